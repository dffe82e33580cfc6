' Edits which flow fields form the aggregation key and how often data is flushed to the database,
' both kept in the shared fc2.xml. Show adds a Save button and calls LoadConfiguration, which
' reads the standalone aggregator settings (stored as XML text inside FlowCollectorConfig), lists
' every field from a field description file and marks the stored key fields. The list's check
' boxes read and write mSelectedFields, the one shared record of checked fields. SaveConfiguration
' writes that list back and, on success, sends signal 129 to the fc2 service. Search text filters
' and highlights the list.
Imports FlowCollector.Aggregator.Standalone
Imports QuataRo.FlowCollector.Protocols
Imports System.Text
Imports System.Xml
Imports System.IO
Imports QuataRo.FlowCollector.Settings
Imports IPCollector
Imports BrightIdeasSoftware
Imports SerializeExtensions
Imports QuataRo.Shared.Components

Public Class AggregatorEdit
    Implements IManagementApplet
    Dim mHost As IManagementHost
    Dim mRemoveEnabledProtocolCodes As String
    ''' <summary>
    ''' Set by any edit to the checks and cleared after a load or a successful save.
    ''' </summary>
    Dim mChanged As Boolean = False
    ''' <summary>
    ''' Key fields currently checked; the check column reads it through GetFieldChecked and writes
    ''' it through PutFieldChecked, and SaveConfiguration stores it in this order.
    ''' </summary>
    Dim mSelectedFields As List(Of TemplateType) = New List(Of TemplateType)
    Dim mPopupKey As String

    ''' <summary>
    ''' Errors in wiring the list are swallowed, so a failure leaves the page usable but without
    ''' those delegates.
    ''' </summary>
    Sub Init(ByVal pSettings As IManagementHost) Implements IManagementApplet.Init

        Try
            mHost = pSettings
            mRemoveEnabledProtocolCodes = mHost.GetOption("RemoveEnabledProtocolCodes")

            ' Check state comes from mSelectedFields rather than from the row objects, so the
            ' checks survive SetObjects and filtering.
            Me.AggregateFields.BooleanCheckStateGetter = AddressOf GetFieldChecked
            Me.AggregateFields.BooleanCheckStatePutter = AddressOf PutFieldChecked
            Me.colChecked.AspectGetter = AddressOf GetFieldRuleText

            ListViewState.LocalizeListView(Me.AggregateFields)
        Catch ex As Exception

        End Try

        ' The AggregatorTemp folder is created under the common folder; an existing folder is left
        ' as it is, and any error is ignored.
        Try
            IO.Directory.CreateDirectory(IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "AggregatorTemp"))
        Catch

        End Try

    End Sub

    Function ItemClick(ByVal Key As String) As Boolean Implements IManagementApplet.ItemClick
        Return True
    End Function

    Function PopupMenu(ByVal Key As String) As Boolean Implements IManagementApplet.PopupMenu
        mPopupKey = Key
        Return True
    End Function

    Function ToolbarPressed(ByVal Key As String) As Boolean Implements IManagementApplet.ToolbarPressed
        ' UCase makes key matching case-insensitive; unknown keys return False so the host can
        ' handle them.
        Select Case UCase(Key)
            Case "LOADSTD"
                Call LoadConfiguration()
            Case "SAVE"
                Call SaveConfiguration()
            Case Else
                Return False
        End Select
        Return True
    End Function

    Function TreeAfterLabelEdit(ByVal Key As String, ByRef Cancel As Integer, ByVal NewString As String) As Boolean
        Return True
    End Function

    Function TreeBeforeLabelEdit(ByVal Key As String, ByVal Cancel As String) As Boolean
        Return True
    End Function

    Function CanProcess(ByVal Key As String) As Boolean Implements IManagementApplet.CanProcess
        ' Unlike ToolbarPressed, this match is case-sensitive.
        Select Case Key
            Case "SETT_AGGREGATOR"
                Return True
            Case Else
                Return False
        End Select

    End Function

    Public Function CanHide() As Boolean Implements IManagementApplet.CanHide
        Return True
    End Function

    ''' <summary>
    ''' Buttons are added on each call. A load error is shown in a message box, and True is still
    ''' returned.
    ''' </summary>
    Function Show(ByVal Key As String) As Boolean Implements IManagementApplet.Show

        Try
            With mHost
                .AddButton("TLB_SPLT", String.Empty, ManagementButtonTypeEnum.Splitter)
                .AddButton("SAVE", Strings2.km(), ManagementButtonTypeEnum.ButtonText)
            End With

            Call LoadConfiguration()

        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

        Return True

    End Function

    Public Function IsSearchSupported() As Boolean Implements IManagementApplet.IsSearchSupported
        Return True
    End Function

    Public Function StartSearch(ByVal SearchText As String) As Boolean Implements IManagementApplet.StartSearch
        Call FilterList(Me.AggregateFields, SearchText)
        Return True
    End Function

    Private Sub SaveListOrder()

        Dim lvs As ListViewState = New ListViewState

        lvs.SaveOrder(Me.AggregateFields)

        lvs = Nothing

    End Sub

    Private Sub RestoreListOrder()

        Try
            ListViewState.RestoreOrder(Me.AggregateFields)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub FilterList(ByVal olv As ObjectListView, ByVal text As String)
        Call FilterListCore(olv, text, StringComparison.CurrentCultureIgnoreCase)
    End Sub

    ''' <summary>
    ''' Empty or null text leaves filter as Nothing, which clears the renderer and ModelFilter so
    ''' every row shows again.
    ''' </summary>
    Private Sub FilterListCore(ByVal olv As ObjectListView, ByVal text As String, ByVal comparison As StringComparison)
        Dim filter As TextMatchFilter = Nothing

        ' Text highlighting requires different filtering
        If Not String.IsNullOrEmpty(text) Then
            filter = New TextMatchFilter(olv, text, comparison)
        End If
        If filter Is Nothing Then
            olv.DefaultRenderer = Nothing
        Else
            olv.DefaultRenderer = New HighlightTextRenderer(filter)
            olv.DefaultRenderer = New HighlightTextRenderer With {.Filter = filter, .UseGdiTextRendering = False}
        End If

        ' The first column keeps its own renderer, which is given the same filter if it is a
        ' highlighting one.
        Dim txtModelInCol As HighlightTextRenderer = TryCast(olv.GetColumn(0).Renderer, HighlightTextRenderer)
        If txtModelInCol IsNot Nothing Then
            txtModelInCol.Filter = filter
        End If

        ' Also set the filter to get the ObjectListView to show only matching rows
        olv.ModelFilter = filter
    End Sub

    ''' <summary>
    ''' Selects the first item whose ToString equals itemText; with no match the selection is
    ''' unchanged.
    ''' </summary>
    Private Sub SelectComboItem(ByVal combo As ComboBox, ByVal itemText As String)
        For xx As Integer = 0 To combo.Items.Count - 1
            If combo.Items(xx).ToString = itemText Then
                combo.SelectedIndex = xx
                Exit For
            End If
        Next

    End Sub

    Private Sub SaveConfiguration()
        Dim configfile As String = System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "fc2.xml")
        Dim fc2conf As FlowCollectorConfig = New FlowCollectorConfig
        Try
            ' A missing file gives the defaults. A file that cannot be read is left as it is, as
            ' writing defaults over it would lose every other setting in it.
            fc2conf = Serializer.FromXMLFile(Of FlowCollectorConfig)(fc2conf, configfile)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Dim cfg As StandaloneAggregatorConfiguration = New StandaloneAggregatorConfiguration
        Try
            ' AggregatorSpecialOptions holds the aggregator settings as an XML string. If it
            ' cannot be parsed, the defaults are kept, so only a readable string keeps its other
            ' options.
            cfg = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(cfg, fc2conf.AggregatorSpecialOptions)
        Catch

        End Try
        ' A new list replaces the old one, so the saved key equals exactly the current checks.
        cfg.AggregateKeyFields = New List(Of String)

        For Each itm In mSelectedFields
            ' ToString gives the enum member name, which LoadConfiguration turns back into a
            ' TemplateType with Enum.TryParse.
            cfg.AggregateKeyFields.Add(itm.ToString)
        Next

        fc2conf.AggregatorSpecialOptions = Serializer.ToXML(Of StandaloneAggregatorConfiguration)(cfg)

        ' An empty box or a value beyond Int32 range makes Convert.ToInt32 throw here, before
        ' anything is written.
        fc2conf.DatabaseFlushInterval = Convert.ToInt32(Me.txtDatabaseSaveInterval.Text)

        If Serializer.ToXMLFile(Of FlowCollectorConfig)(fc2conf, configfile) = False Then
            MessageBox.Show(String.Format("Error writing configuration to file {0}.", configfile))
        Else : ServiceInstallerAPI.ServiceSendSignal("fc2", 129)
            mChanged = False

        End If

    End Sub

    ''' <summary>
    ''' Loads the page from fc2.xml, the file SaveConfiguration writes: the fields list, the checked
    ''' key fields and the save interval.
    ''' </summary>
    Private Sub LoadConfiguration()
        Dim fc2conf As FlowCollectorConfig = New FlowCollectorConfig
        Dim cfg As StandaloneAggregatorConfiguration = New StandaloneAggregatorConfiguration
        ' Any read error keeps the defaults. If fc2.xml loads but its aggregator XML does not, the
        ' fc2conf values still fill the page.
        Try
            fc2conf = Serializer.FromXMLFile(Of FlowCollectorConfig)(fc2conf, System.IO.Path.Combine(CollectorCommonPath.GetQuataRoCommonFolder(), "fc2.xml"))
            cfg = Serializer.FromXML(Of StandaloneAggregatorConfiguration)(cfg, fc2conf.AggregatorSpecialOptions)
        Catch
        End Try

        mSelectedFields.Clear()
        For Each name As String In cfg.AggregateKeyFields
            Dim field As TemplateType
            ' Names that are not TemplateType members are dropped, so they disappear from the file
            ' on the next save.
            If [Enum].TryParse(name, field) Then mSelectedFields.Add(field)
        Next
        ' mSelectedFields is filled before SetObjects so the check getter already sees the stored
        ' key fields when rows are drawn.
        Me.AggregateFields.SetObjects(LoadTemplateItems())
        Me.txtDatabaseSaveInterval.Text = fc2conf.DatabaseFlushInterval.ToString
        mChanged = False
    End Sub

    Private Sub Setting_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        mChanged = True
    End Sub

    ''' <summary>
    ''' Returns the node text converted to the type of defaultValue. Int64 defaults are still
    ''' converted with ToInt32. A missing node or a failed conversion returns defaultValue, e.g.
    ''' default 0 and text "abc" give 0.
    ''' </summary>
    Private Function GetXmlValue(ByVal doc As XmlDocument, ByVal xpath As String, ByVal defaultValue As Object) As Object
        Dim nd As XmlNode = doc.SelectSingleNode(xpath)
        If Not nd Is Nothing Then
            Try
                If defaultValue.GetType Is GetType(String) Then
                    Return nd.InnerText
                ElseIf defaultValue.GetType Is GetType(Int32) Or defaultValue.GetType Is GetType(Int64) Then
                    Return Convert.ToInt32(nd.InnerText)
                ElseIf defaultValue.GetType Is GetType(Boolean) Then
                    Return Convert.ToBoolean(nd.InnerText)
                Else
                    Return nd.InnerText
                End If
            Catch ex As Exception
                Return defaultValue
            End Try
        Else : Return defaultValue
        End If
    End Function

    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatabaseSaveInterval.KeyPress
        ' Codes 48 to 57 are the digits 0 to 9; every other key is cancelled.
        If Asc(e.KeyChar) < 48 OrElse Asc(e.KeyChar) > 57 Then
            ' Cancel the keystroke
            e.Handled = True
        End If
        ' Backspace (8) is let through again after the digit check cancelled it.
        If Asc(e.KeyChar) = 8 Then
            ' Re-enable the use of the backspace key
            e.Handled = False
        End If
    End Sub

    Private Sub Unicode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Encoding.Unicode is little-endian UTF-16, so byte 0 is the low byte of the character
        ' code. For example, code 0x41 'A' stays 'A', while code 0x0141 becomes 0x41 'A'.
        Dim unic As Char = Chr(Encoding.Unicode.GetBytes(New Char() {e.KeyChar})(0))

        If e.KeyChar <> unic Then
            e.KeyChar = unic
        End If

    End Sub

    Private Function LoadTemplateItems() As List(Of AggregateTemplateItem)

        Dim fis As FieldsInfo = New FieldsInfo
        Dim fn As String

        Try
            ' Tries a file named for the UI culture first, e.g. settings\fifull.de-DE.xml for
            ' de-DE, and falls back to settings\fifull.xml.
            fn = System.String.Format(System.IO.Path.Combine(Application.StartupPath, "settings\fifull.{0}.xml"), System.Globalization.CultureInfo.CurrentUICulture.Name)

            If Not System.IO.File.Exists(fn) Then
                fn = System.IO.Path.Combine(Application.StartupPath, "settings\fifull.xml")
            End If

            ' A read failure leaves the FieldsInfo created above, so the list gets whatever fields
            ' it holds.
            fis = Serializer.FromXMLFile(Of FieldsInfo)(fis, fn)
        Catch
        End Try

        Dim result As List(Of AggregateTemplateItem) = New List(Of AggregateTemplateItem)

        For Each inf As FieldInfo In fis.Fields
            Dim item As AggregateTemplateItem = New AggregateTemplateItem(inf.Type)
            item.Description = inf.Description
            item.DisplayName = inf.Name

            ' The target column is the field's enum name, the same text used for saved key fields.
            item.TargetColumn = inf.Type.ToString
            item.TargetColumnType = inf.DataType

            result.Add(item)
        Next

        Return result
    End Function

    Private Sub AggregateFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AggregateFields.SelectedIndexChanged
        ' With no row selected, the description label is cleared.
        Dim itm As AggregateTemplateItem = Me.AggregateFields.SelectedObject
        If Not itm Is Nothing Then
            Me.lbAggregationFieldInfo.Text = itm.Description
        Else : Me.lbAggregationFieldInfo.Text = String.Empty
        End If
    End Sub

    Private Function GetFieldChecked(ByVal model As Object) As Boolean
        Return mSelectedFields.Contains(DirectCast(model, AggregateTemplateItem).FlowField)
    End Function

    ''' <summary>
    ''' Returning newValue lets the list show the new state. Every change marks the page as changed.
    ''' </summary>
    Private Function PutFieldChecked(ByVal model As Object, ByVal newValue As Boolean) As Boolean
        If newValue Then
            mSelectedFields.Add(DirectCast(model, AggregateTemplateItem).FlowField)
        Else : mSelectedFields.Remove(DirectCast(model, AggregateTemplateItem).FlowField)
        End If

        mChanged = True

        Return newValue
    End Function

    Private Function GetFieldRuleText(ByVal model As Object) As Object
        ' The column shows one of two Strings2 texts, chosen by whether the field is part of the
        ' key.
        Return If(mSelectedFields.Contains(DirectCast(model, AggregateTemplateItem).FlowField), Strings2.hj(), Strings2.hh())
    End Function

End Class
