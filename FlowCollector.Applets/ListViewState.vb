''' <summary>
''' Saves and restores the column layout and selection of list views as XML files in the collector's
''' local folder, each named after its control. For a plain ListView, Columns maps each column's Tag
''' to "displayIndex:width". For an ObjectListView, it holds the control's base64-encoded saved
''' state under "state" and the selected row's RowObject under "selected". SaveOrder fills Columns
''' and then calls ToFile, and RestoreOrder reads it back through FromFile, swallowing errors so a
''' missing file leaves the view unchanged.
''' </summary>
<Serializable(), System.Runtime.InteropServices.ComVisible(False)> _
Public Class ListViewState
    Public SelectedItem As String = String.Empty
    Public Columns As QuataRo.Shared.Components.General.SerializableDictionary(Of String, String)
    Public SortColumnName As String
    Public SortColumnOrder As System.Windows.Forms.SortOrder

    Public Sub ToFile(ByVal Name As String)
        ' Views with the same Name share one file, so each overwrites the other's layout.
        Dim NormalFileName As String = IO.Path.Combine(CollectorCommonPath.GetCollectorLocalFolder(), Name & ".xml")
        Dim NormalSerializer As New System.Xml.Serialization.XmlSerializer(GetType(ListViewState))
        Dim NormalWriter As New System.IO.StreamWriter(NormalFileName)
        NormalSerializer.Serialize(NormalWriter, Me)
        NormalWriter.Close()
        NormalWriter.Dispose()
    End Sub

    Public Shared Function FromFile(ByVal Name As String) As ListViewState
        Dim NormalDeserializer As New System.Xml.Serialization.XmlSerializer(GetType(ListViewState))
        Dim NormalFileName As String = IO.Path.Combine(CollectorCommonPath.GetCollectorLocalFolder(), Name & ".xml")
        ' FileMode.Open throws when no file exists, and the RestoreOrder callers catch that.
        Using NormalStream As New IO.FileStream(NormalFileName, IO.FileMode.Open)
            FromFile = CType(NormalDeserializer.Deserialize(NormalStream), ListViewState)
        End Using
    End Function

    Public Sub SaveOrder(ByVal lv As System.Windows.Forms.ListView)
        Dim lvcItem As System.Windows.Forms.ColumnHeader

        Columns = New QuataRo.Shared.Components.General.SerializableDictionary(Of String, String)
        For Each lvcItem In lv.Columns
            ' A column at display position 2 and 120 pixels wide is stored as "2:120".
            Columns.Add(lvcItem.Tag, lvcItem.DisplayIndex.ToString + ":" + lvcItem.Width.ToString)
        Next

        ToFile(lv.Name)
    End Sub

    Public Sub SaveOrder(ByVal lv As BrightIdeasSoftware.ObjectListView)
        If lv Is Nothing Then Exit Sub
        Columns = New QuataRo.Shared.Components.General.SerializableDictionary(Of String, String)
        ' SaveState returns bytes, and base64 lets them sit in the string dictionary.
        Columns.Add("state", System.Convert.ToBase64String(lv.SaveState))
        ' With nothing selected, SelectedObjects(0) throws and the catch leaves "selected" out, so
        ' only the layout is saved.
        Try
            Columns.Add("selected", lv.SelectedObjects(0).RowObject)
        Catch
        End Try
        ToFile(lv.Name)
    End Sub


    Public Shared Sub RestoreOrder(ByVal lv As System.Windows.Forms.ListView)
        Try
            Dim lvs As ListViewState = FromFile(lv.Name)
            For Each kv As KeyValuePair(Of String, String) In lvs.Columns
                Dim s As String = kv.Value
                ' "2:120" splits into display index 2 and width 120, matching what SaveOrder
                ' writes.
                Dim ss() As String = s.Split(CChar(":"))
                ' GetHeader returns Nothing for a Tag no longer present, so the next assignment
                ' throws and the outer catch abandons the remaining columns.
                Dim col As System.Windows.Forms.ColumnHeader = GetHeader(lv, kv.Key)
                col.DisplayIndex = CInt(ss(0))
                col.Width = CInt(ss(1))
                col = Nothing
            Next
        Catch
        End Try
    End Sub


    Public Shared Sub RestoreOrder(ByVal lv As BrightIdeasSoftware.ObjectListView)
        Try
            Dim lvs As ListViewState = FromFile(lv.Name)
            ' A file without "state" makes this lookup throw, and the whole restore is skipped.
            lv.RestoreState(System.Convert.FromBase64String(lvs.Columns("state")))
            Try
                ' The inner Try means a missing "selected" entry only skips reselection and keeps
                ' the restored layout.
                Dim s As String = lvs.Columns("selected")
                For Each f As Object In lv.Objects
                    ' This is late-bound access, and the first model whose RowObject equals the
                    ' saved value is selected and scrolled into view.
                    If f.rowobject = s Then
                        lv.SelectObject(f)
                        lv.EnsureModelVisible(f)
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        Catch
        End Try
    End Sub

    Friend Shared Sub PopulateListView(ByVal listView As System.Windows.Forms.ListView, ByVal Src As System.Data.SqlClient.SqlDataReader, ByVal dict As System.Collections.Generic.Dictionary(Of String, KeyValueParser))
        Dim s As String

        listView.BeginUpdate()
        Try

            listView.Items.Clear()

            Do While Src.Read = True
                Dim itm As System.Windows.Forms.ListViewItem
                ' The item text is the field named by column 0's Tag, while the item's Tag holds
                ' the reader's first field.
                itm = New System.Windows.Forms.ListViewItem(Src.Item(listView.Columns(0).Tag).ToString.Trim)
                itm.Tag = Src(0)
                For Each col As System.Windows.Forms.ColumnHeader In listView.Columns
                    Try
                        ' Column 0 is already the item text, so only later columns add subitems.
                        If col.Index > 0 Then
                            s = Src.Item(col.Tag).ToString.Trim
                            If dict IsNot Nothing Then
                                Try
                                    ' A matching parser maps the raw value to its paired text, and
                                    ' a missing parser or key keeps the raw value.
                                    s = dict.Item(CStr(col.Tag)).Pairs.Item(s)
                                Catch
                                End Try
                            End If
                            itm.SubItems.Add(s)
                        End If
                    Catch
                    End Try
                Next
                listView.Items.Add(itm)
            Loop
        Catch ex As Exception
            ' A failed read reaches the caller, so a partly filled list is not taken as complete.
            Throw
        Finally
            ' EndUpdate runs even when Read throws, so the view is never left frozen.
            listView.EndUpdate()
        End Try


    End Sub

    Private Shared Function GetHeader(ByVal lv As System.Windows.Forms.ListView, ByVal s As String) As System.Windows.Forms.ColumnHeader
        Dim ch As System.Windows.Forms.ColumnHeader
        For Each ch In lv.Columns
            ' The Object-typed Tag is compared with the string, and the first match wins.
            If ch.Tag = s Then
                Return ch
            End If
        Next
        Return Nothing
    End Function

    Public Shared Sub LocalizeListView(ByVal Lv As BrightIdeasSoftware.ObjectListView)
        With Lv
            .MenuLabelGroupBy = Strings2.GroupBy()
            .MenuLabelLockGroupingOn = Strings2.LockGroupingOn()
            .MenuLabelSortAscending = Strings2.SortAscending()
            .MenuLabelSortDescending = Strings2.SortDescending()
            .MenuLabelTurnOffGroups = Strings2.TurnOffGroups()
            .MenuLabelUnlockGroupingOn = Strings2.UnlockGroupingOn()
            .MenuLabelUnsort = Strings2.Unsort()
        End With
    End Sub

End Class
