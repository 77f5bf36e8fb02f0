Imports System.ComponentModel
Imports System.Configuration.Install

Public Class ProjectInstaller
    'This installer is used to install your service into the Services control panel.


    Public Sub New()
        MyBase.New()

        'required by the designer
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Takes no action; the LocalSystem account is set in InitializeComponent.
    ''' </summary>
    Private Sub ServiceProcessInstaller1_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceProcessInstaller1.AfterInstall

    End Sub
End Class
