Option Explicit
Public Class frmMain

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        myInit()
    End Sub

    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New frmMain)
    End Sub

    Private WithEvents oGameUIManager As GameUIManager

    ''' <summary>
    ''' The manager reads the form's size and font, so it must be created after InitializeComponent.
    ''' </summary>
    Private Sub myInit()
        Me.oGameUIManager = New GameUIManager(Me)
    End Sub
End Class
