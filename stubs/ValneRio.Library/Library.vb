' Stand-in for the maker's shared library (ValneRio.Library), written from its callers: logging
' to a file, the licence server (which always refuses here), the about box and the website links.
Public Class Application
    Public Property Company As String = ""
    Public Property ProgramName As String = ""
    Public ReadOnly Property Logging As Logging
    Public ReadOnly Property Licensing As New Licensing
    Public ReadOnly Property Website As Website
    Public Property OEMProductName As String = ""
    Public Property OEMProductLongName As String = ""
    Public Property OEMAboutImage As System.Drawing.Image
    Public Property OEMAboutDisableOrderButton As Boolean
    Public Property OEMAboutDisableActivateButton As Boolean
    Public Property OEMAboutDisableUnlockButton As Boolean

    Public Sub New()
        Logging = New Logging(Me)
        Website = New Website(Logging)
    End Sub
End Class

Public Class Logging
    Private ReadOnly _application As Application
    Public Property LogDeleteThreshold As Integer

    Friend Sub New(application As Application)
        _application = application
    End Sub

    ''' <summary>%LOCALAPPDATA%\Company\ProgramName.log</summary>
    Public ReadOnly Property LogFile As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _application.Company, _application.ProgramName & ".log")
        End Get
    End Property

    Public Sub LogMessageToFile(message As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LogFile))
        IO.File.AppendAllText(LogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & message & Environment.NewLine)
    End Sub
End Class

''' <summary>Stands for the maker's licence server, which this machine cannot reach: it always refuses.</summary>
Public Class Licensing
    Public Property password As String
    Public Property ProductCode As String
    Public Property ProductName As String
    Public Property ProductVersion As String
    Public Property Language As String

    Public Function IsLicensed() As Boolean
        Return False
    End Function

    Public Function IsDemo() As Boolean
        Return False
    End Function

    ''' <summary>A modal about box on the caller's window rectangle.</summary>
    Public Sub ShowAbout(left As Single, top As Single, width As Single, height As Single, language As String, productName As String, productLongName As String, aboutImage As System.Drawing.Image, disableOrderButton As Boolean, disableActivateButton As Boolean, disableUnlockButton As Boolean, showOnStartup As Boolean, copyright As String)
        If String.IsNullOrEmpty(productName) Then productName = Me.ProductName & " " & ProductVersion
        Using f As New Form With {.Text = "About " & productName, .StartPosition = FormStartPosition.Manual, .FormBorderStyle = FormBorderStyle.FixedDialog}
            f.SetBounds(CInt(left + (width - 360) / 2), CInt(top + (height - 160) / 2), 360, 160)
            f.Controls.Add(New Label With {.Text = productName & Environment.NewLine & productLongName & Environment.NewLine & copyright, .Dock = DockStyle.Fill})
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            f.Controls.Add(ok)
            f.AcceptButton = ok
            f.ShowDialog()
        End Using
    End Sub
End Class

Public Class Website
    Private ReadOnly _logging As Logging

    ''' <summary>The one setting every address is built from.</summary>
    Public Property BaseAddress As String = "https://www.example.com/"

    Friend Sub New(logging As Logging)
        _logging = logging
    End Sub

    Public Sub CheckForUpdatesURL(productCode As String, language As String, version As String)
        Open("updates?product=" & Uri.EscapeDataString(productCode) & "&language=" & Uri.EscapeDataString(language) & "&version=" & Uri.EscapeDataString(version))
    End Sub

    Public Sub OpenSupportPage(productCode As String, language As String, version As String)
        Open("support?product=" & Uri.EscapeDataString(productCode) & "&language=" & Uri.EscapeDataString(language) & "&version=" & Uri.EscapeDataString(version))
    End Sub

    Public Sub OpenCompanyWebsite(page As String)
        Open(page)
    End Sub

    Private Sub Open(relative As String)
        Dim address As String = New Uri(New Uri(BaseAddress), relative).ToString()
        _logging.LogMessageToFile("Open " & address)
        Process.Start(New ProcessStartInfo(address) With {.UseShellExecute = True})
    End Sub
End Class
