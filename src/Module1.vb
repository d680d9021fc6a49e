Imports System.ServiceModel
Imports System.Security.Principal

Module Module1
    ''' <summary>
    ''' Visual styles and text rendering are set before any form is created; Form1 runs only when
    ''' the current Windows identity is in the Administrators role or the machine name contains
    ''' "devworkstation".
    ''' </summary>
    Sub Main()

        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            Dim id As WindowsIdentity = WindowsIdentity.GetCurrent()
            ' Under UAC an unelevated token reports False here even for an administrator account.
            Dim p As New WindowsPrincipal(id)
            If Not p.IsInRole(WindowsBuiltInRole.Administrator) And Not System.Environment.MachineName.ToLower.Contains("devworkstation") Then
                Dim msgRunAsAdministrator As String = "You must run this application as administrator." & vbCrLf & Application.ExecutablePath
                MsgBox(msgRunAsAdministrator, vbOKCancel, "RUN AS ADMINISTRATOR")
                Application.Exit()
            Else
                'Clean Start
                Application.Run(Form1)
            End If
        Catch ex As Exception
            If ex IsNot Nothing Then
                MsgBox(ex.Message, vbOKCancel, "Installation Error")
            End If
        End Try


    End Sub

End Module
