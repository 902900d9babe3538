' Downloads URL into SaveFile asynchronously with a fresh WebClient per attempt, then accepts the
' result only if the saved file opens as a bitmap. A failed transfer or unreadable image triggers
' up to three attempts in total, tracked by the shared Retri counter. URL and SaveFile must be set
' before DownloadPage is called. The outcome is raised as FileGot or FileGotError through the
' SynchronizationContext given to the constructor, so handlers run on that context's thread.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Threading

Public Class GetterClass
    Public BackURL As String
    Public URL As String
    Public SaveFile As String

    Public Event FileGot(ByVal URL As String, ByVal SaveFile As String)
    Public Event FileGotError(ByVal ErrorCode As Integer, ByVal SaveFile As String)

    ' Start an Asynchronous task...
    Private context As SynchronizationContext
    Private Class UserState
        Public getter As GetterClass
        Public proxy As IWebProxy
    End Class
    Private Const MaxRetris As Byte = 3
    ''' <summary>
    ''' Counts failed attempts in the current cycle and is reset to 0 on either final outcome. With
    ''' MaxRetris = 3, failures 1 and 2 retry and failure 3 reports the error.
    ''' </summary>
    Private Retri As Byte = 0

    Public Sub New(ByVal contextThread As SynchronizationContext)
        context = contextThread
    End Sub
    Public Sub DownloadPage(ByVal proxy As IWebProxy)
        Dim _WebClient As New WebClient
        If Not IsNothing(proxy) Then _WebClient.Proxy = proxy
        _WebClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
        ' Add our Event handler for download completion.
        AddHandler _WebClient.DownloadFileCompleted, AddressOf DownloadFileCompleted
        Dim state = New UserState
        state.getter = Me
        state.proxy = proxy
        _WebClient.DownloadFileAsync(New Uri(URL), SaveFile, state)
    End Sub

    Private Sub DownloadFileCompleted(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        ' Each completion disposes the client that finished, since DownloadPage builds a new one
        ' for every attempt.
        CType(sender, WebClient).Dispose()
        If IsNothing(e.Error) Then
            'control to verify coherence
            Dim isInvalid As Boolean = True
            ' isInvalid is cleared only when the saved file opens as a bitmap. A missing or
            ' unreadable file leaves it True and leads to a retry.
            Try
                If File.Exists(SaveFile) Then
                    Using bM As New Bitmap(SaveFile)
                        isInvalid = False
                    End Using
                End If
            Catch ex As Exception
                ' BackURL keeps the caller's URL before any rewrite, so the final outcome can
                ' restore it.
                If String.IsNullOrEmpty(BackURL) Then BackURL = URL
                Dim txt As String = File.ReadAllText(SaveFile)
                If Not (txt.IndexOf("StyleNotDefined") < 0) Then
                    ' If the server answered with a StyleNotDefined message, the STYLES token is
                    ' altered so that the retry requests a different URL.
                    URL = URL.Replace("STYLES", "xxSTYLESxx")
                End If

            End Try

            If isInvalid Then
                Retri += 1
                If Retri < MaxRetris Then
                    'document PROBLEM
                    If File.Exists(SaveFile) Then
                        File.Delete(SaveFile)
                    End If
                    ' The retry reuses the proxy carried in UserState.
                    DownloadPage(CType(e.UserState, UserState).proxy)
                Else
                    'SEND EROR
                    If Not String.IsNullOrEmpty(BackURL) Then URL = BackURL : BackURL = Nothing
                    Retri = 0
                    ' In this branch e.Error is Nothing, so ProcExitERROR cannot read a response
                    ' and reports -99.
                    context.Send(AddressOf ProcExitERROR, e.Error)
                End If
            Else
                If Not String.IsNullOrEmpty(BackURL) Then URL = BackURL : BackURL = Nothing
                Retri = 0
                ' Send runs the handler synchronously on the context and blocks this completion
                ' thread until it returns.
                context.Send(AddressOf ProcExitOK, CType(e.UserState, UserState).getter)
            End If
        Else
            Retri += 1
            If Retri < MaxRetris Then
                'document PROBLEM
                If File.Exists(SaveFile) Then
                    File.Delete(SaveFile)
                End If
                DownloadPage(CType(e.UserState, UserState).proxy)
            Else
                'SEND EROR
                If Not String.IsNullOrEmpty(BackURL) Then URL = BackURL : BackURL = Nothing
                Retri = 0
                context.Send(AddressOf ProcExitERROR, e.Error)
            End If
        End If
    End Sub

    Private Sub ProcExitOK(ByVal State As GetterClass)
        RaiseEvent FileGot(URL, SaveFile)
    End Sub

    Private Sub ProcExitERROR(ByVal State As Exception)
        ' The value stays -99 unless State is a WebException carrying an HTTP response. For
        ' example, a 404 reply yields errCode 404.
        Dim errCode As Integer = -99
        Try
            Dim wEx As WebException = CType(State, WebException)
            Dim htpRes As HttpWebResponse = CType(wEx.Response, HttpWebResponse)
            errCode = CInt(htpRes.StatusCode)
            If File.Exists(SaveFile) Then
                File.Delete(SaveFile)
            End If
        Catch ex As Exception
            errCode = -99
        End Try
        RaiseEvent FileGotError(errCode, SaveFile)
    End Sub
End Class
