Imports System.IO
Imports System.Threading

''' <summary>
''' Starts MainForm as the application framework does (its default instance, run as the main
''' form) on a UI thread of its own, and answers the windows that open as a user would.
''' </summary>
Public Module UserAtTheScreen

    Public ReadOnly Property SettingsPath As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "dbHealthSettings.xml")
        End Get
    End Property

    ''' <summary>
    ''' A first start: no settings file, and the shared settings document read again.
    ''' </summary>
    Public Sub ForgetSettings()
        File.Delete(SettingsPath)
        Call New MyXmlSettingsFile().Reload()
    End Sub

    Public Sub ClickButton(ByVal f As Form, ByVal name As String)
        CType(f.Controls.Find(name, True)(0), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Each 200 ms every open window but MainForm goes to answer; once ready(MainForm) holds the
    ''' program is closed. Returns the type names of the windows seen, in order.
    ''' </summary>
    ''' <summary>
    ''' Runs the test body on a UI thread of its own, as one desktop session.
    ''' </summary>
    Public Sub OnUiThread(ByVal body As Action)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>
    ''' One start of the program on the UI thread: each 200 ms every open window but MainForm goes
    ''' to answer; once ready(MainForm) holds the program is closed. Returns the type names of the
    ''' windows seen, in order.
    ''' </summary>
    Public Function RunProgram(ByVal answer As Action(Of Form), ByVal ready As Func(Of MainForm, Boolean), Optional ByVal timeoutSeconds As Integer = 25) As List(Of String)
        Dim seen As New List(Of String)
        Dim main As MainForm = Global.DatabaseHealth2.My.MyProject.Forms.MainForm
        Dim started As DateTime = DateTime.Now
        Dim timer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If Not seen.Contains(f.GetType().Name) Then seen.Add(f.GetType().Name)
                    If f IsNot main AndAlso f.Visible Then answer(f)
                Next
                If (main.Visible AndAlso ready(main)) OrElse (DateTime.Now - started).TotalSeconds > timeoutSeconds Then
                    timer.Stop()
                    main.Close()
                End If
            End Sub
        timer.Start()
        Application.Run(main)
        timer.Dispose()
        Return seen
    End Function

End Module
