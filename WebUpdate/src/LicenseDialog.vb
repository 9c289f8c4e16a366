Public Class LicenseDialog

    ''' <summary>
    ''' Stores no value of its own: it reads and writes the label text directly, as LicenseText does
    ''' with the text box.
    ''' </summary>
    Public Property AppName As String
        Get
            Return AppName_Label.Text
        End Get
        Set(value As String)
            AppName_Label.Text = value
        End Set
    End Property
  
    Public Property LicenseText As String
        Get
            Return License_TextBox.Text
        End Get
        Set(value As String)
            License_TextBox.Text = value
        End Set
    End Property
  
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Me.New() runs InitializeComponent first, so the label and text box exist before they are
    ''' assigned.
    ''' </summary>
    Public Sub New(appname As String, license As String)
        Me.New()
        AppName_Label.Text = appname
        License_TextBox.Text = license
    End Sub
    ''' <summary>
    ''' Übersetzung für verschiedene Sprachen
    ''' </summary>
    Public Sub SetLanguage(lang As UpdateMessages)
        ' Only the caption and the two buttons are relabelled; the app name and license text stay
        ' as already set.
        Me.Text = lang.LicenseDialogCaption
        Cancel_Button.Text = lang.DeclineButtonText
        OK_Button.Text = lang.AcceptButtonText
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Setting DialogResult before closing lets a ShowDialog caller tell accept (OK) from
        ' decline (Cancel).
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
