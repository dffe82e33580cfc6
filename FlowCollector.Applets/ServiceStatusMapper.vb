' Maps a Windows service controller status to display text taken from the Strings2 resources, with
' a generic fallback text for any value not listed.
Imports System.ServiceProcess
Imports FlowCollector.Applets.My

''' <summary>
'''  Текстовое представление статуса службы.
''' </summary>
Friend NotInheritable Class ServiceStatusMapper

   Public Shared Function GetStatusText(ByVal status As ServiceProcess.ServiceControllerStatus)

      ' The empty default never reaches the caller, because Case Else assigns a value to every
      ' status the named cases miss.
      Dim value As String = String.Empty

      Select Case status

         Case ServiceProcess.ServiceControllerStatus.Stopped

            value = Strings2.SCSTATUS_Stopped

         Case ServiceProcess.ServiceControllerStatus.StopPending

            value = Strings2.SCSTATUS_StopPending

         Case ServiceProcess.ServiceControllerStatus.Running

            value = Strings2.SCSTATUS_Running

         Case ServiceProcess.ServiceControllerStatus.StartPending

            value = Strings2.SCSTATUS_StartPending

         Case ServiceProcess.ServiceControllerStatus.Paused

            value = Strings2.SCSTATUS_Paused

         Case ServiceProcess.ServiceControllerStatus.PausePending

            value = Strings2.SCSTATUS_PausePending

         Case ServiceProcess.ServiceControllerStatus.ContinuePending

            value = Strings2.SCSTATUS_ContinuePending

         ' Any value outside the seven named members, such as an integer cast to the enum, lands
         ' here.
         Case Else

            value = Strings2.SCSTATUS_Other

      End Select

      Return value

   End Function

End Class
