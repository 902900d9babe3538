' Runs a feature-information query against a map service for a list of layers and shows the answer
' in this form. DoNewIdent sends the request(s), records the outcome in WasOK and StatusMessage,
' and raises IdentFinished. A caller then uses ShowIdentResult, which only works after a
' successful DoNewIdent. For XML answers, each layer becomes one table in DSInfo with a matching
' entry in TableTitles, browsed one at a time in the grid. Any other format is saved to a
' temporary file, shown in the browser control and deleted after loading or when the form closes.
Imports System.Net
Imports System.IO
Imports System.Data
Imports System.Xml
Imports System.Drawing
Imports OGCMaps
Imports ConfigLoader


Public Class featureInfoResponse
    ''' <summary>
    ''' Raised from the FormClosed handler after the temporary file has been dealt with.
    ''' </summary>
    Public Event WindowClosed(ByVal sender As featureInfoResponse)
    ''' <summary>
    ''' Raised at the end of DoNewIdent; handlers should read WasOK and StatusMessage before calling
    ''' ShowIdentResult.
    ''' </summary>
    Public Event IdentFinished(ByVal sender As featureInfoResponse)

    ''' <summary>
    ''' One DataTable per layer that returned features in XML mode, filled by DoNewIdent and bound
    ''' to dgInfo.
    ''' </summary>
    Private DSInfo As DataSet = New DataSet
    Private TableTitles As String()
    Private pgFI As getFeatureInfo
    Private pLayers As List(Of String)
    Private pUseProxy As Boolean

    Public StatusMessage As String = ""
    ''' <summary>
    ''' Stays False until a DoNewIdent path reaches success, so a failed or unfinished query reads
    ''' as not OK.
    ''' </summary>
    Public WasOK As Boolean = False


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Temporary file for non-XML answers; after a successful download it holds the path with the
    ''' extension appended, which ShowIdentResult opens and FormClosed deletes.
    ''' </summary>
    Private OutF As String
    ''' <summary>
    ''' Only stores the query, layer list and proxy flag; no request is sent until DoNewIdent.
    ''' </summary>
    Public Sub New(ByVal gFI As getFeatureInfo, ByVal Layers As List(Of String), ByVal UseProxy As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        Me.Text = Config.Lang.getText4Key("FeatureInfo")
        Config.Lang.setTexts(Me, Nothing)

        pgFI = gFI
        pLayers = Layers
        pUseProxy = UseProxy
        '' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub DoNewIdent()
        ' The encoded URL carries "~" as a placeholder that is replaced with layer names below.
        Dim FIURL As String = pgFI.ToUrlEncodedString()
        ' A new Guid gives each query its own file name, so two open forms do not write to the
        ' same file.
        OutF = Config.TempPath & "gfi" & Guid.NewGuid.ToString

        ' XML mode sends one request per layer, so each layer's features can become a separate
        ' table.
        If pgFI.Info_Format = "text/xml" Then
            '---FeatureInfo en xml

            For i = 0 To pLayers.Count - 1
                '----Creamos http y forzamos el proxy
                Dim myRequest As WebRequest = WebRequest.Create(FIURL.Replace("~", pLayers.Item(i)))
                ' The proxy is used only when both the global setting and this form's flag are on.
                If Config.UseProxy And pUseProxy Then
                    myRequest.PreAuthenticate = True

                    If Config.Services.getProxyBypassList <> "" Then
                        myRequest.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(";"))
                    Else
                        myRequest.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True)
                    End If

                    myRequest.Proxy.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
                    myRequest.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
                End If
                ' This sets the protocols for the whole process, not just this request.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11
                Dim myResponse As HttpWebResponse
                Try
                    ' Any request failure ends the whole query with an error; tables already built
                    ' from earlier layers stay in DSInfo.
                    myResponse = myRequest.GetResponse()
                Catch ex As Exception
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError")
                    WasOK = False
                    GoTo Finished
                End Try

                '----Si el Content Type no es xml, salimos con error.
                If myResponse.ContentType.ToLower.Split(";")(0).Trim <> "text/xml" Then
                    myResponse.Close()
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError")
                    WasOK = False
                    GoTo Finished
                End If

                Dim myReader As New StreamReader(myResponse.GetResponseStream)
                Dim DocXML As New XmlDocument

                '---- Just to prevent external XML access
                DocXML.XmlResolver = Nothing

                DocXML.Load(myReader)
                myResponse.Close()

                '----Mostramos el error si algo ha ido mal y salimos
                If DocXML.ChildNodes(DocXML.ChildNodes.Count - 1).Name.ToLower = "serviceexceptionreport" Then
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError")
                    WasOK = False
                    GoTo Finished
                End If

                '----Procesamos el documento
                If DocXML.ChildNodes(DocXML.ChildNodes.Count - 1).ChildNodes.Count > 0 Then
                    ' TableTitles grows in step with DSInfo.Tables, so title N always belongs to
                    ' table N. Layers that return no features get neither a title nor a table, so this
                    ' index is not the pLayers index.
                    ReDim Preserve TableTitles(DSInfo.Tables.Count)
                    TableTitles(DSInfo.Tables.Count) = If(TypeOf Config.ActMap Is WMS, DirectCast(Config.ActMap, WMS).Layers.GetTitle4LayerName(pLayers.Item(i)), pLayers.Item(i))
                    ' Columns are taken from the attributes of the first feature element only.
                    Dim DataTable As DataTable = createDataTable(DocXML.ChildNodes(DocXML.ChildNodes.Count - 1).ChildNodes(0))
                    For j = 0 To DocXML.ChildNodes(DocXML.ChildNodes.Count - 1).ChildNodes.Count - 1
                        ' Values are placed by position, so each feature's visible attributes fill
                        ' the columns in order, not by name.
                        addTableRow(DocXML.ChildNodes(DocXML.ChildNodes.Count - 1).ChildNodes(j), DataTable)
                    Next
                    DSInfo.Tables.Add(DataTable)
                End If
            Next

            ' An empty DataSet means no layer returned features; this is reported as no results
            ' rather than as an error.
            If DSInfo.Tables.Count = 0 Then
                StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                WasOK = False
            Else
                WasOK = True
            End If
        Else
            '---Un formato distinto de texto/xml
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11
            Dim myClient As New WebClient
            If Config.UseProxy And pUseProxy Then
                ' Empty entries are dropped here, so an empty bypass list gives no bypass
                ' addresses.
                myClient.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
                myClient.Proxy.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
                myClient.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
            End If
            Try
                Dim OutgoingFileExt As String = String.Empty
                '---Primero lo probamos con GetResponse para evitar bloquear el acad
                Try
                    ' All layers go in a single request, e.g. layers "a" and "b" put "a,b" in
                    ' place of "~".
                    Dim FIRequest As HttpWebRequest = WebRequest.Create(New Uri(FIURL.Replace("~", String.Join(",", pLayers.ToArray))))
                    If Config.UseProxy And pUseProxy Then
                        FIRequest.Proxy = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
                        FIRequest.Proxy.Credentials = New System.Net.NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
                    End If
                    Dim FIResponse As WebResponse = FIRequest.GetResponse()

                    Dim Stream As Stream = FIResponse.GetResponseStream()
                    ' Copies the response into OutF in 256-byte chunks until Read returns 0.
                    Using fs As New FileStream(OutF, FileMode.Create)
                        Dim read As Integer
                        Dim buffer As Byte() = New Byte(255) {}
                        read = Stream.Read(buffer, 0, buffer.Length())
                        Do While (read > 0)
                            fs.Write(buffer, 0, read)
                            read = Stream.Read(buffer, 0, buffer.Length())
                        Loop
                    End Using
                    ' The file extension is the media subtype, e.g. "text/html; charset=utf-8"
                    ' gives "html".
                    OutgoingFileExt = FIResponse.ContentType.Split(";")(0).Split("/")(1)
                    Stream.Close()
                    Stream.Dispose()
                    FIResponse.Close()
                Catch
                    ' A part written before a failure is dropped, so the WebClient download below runs.
                    If File.Exists(OutF) Then File.Delete(OutF)
                End Try
                ' The WebClient download runs only when the first attempt left no file.
                If Not File.Exists(OutF) Then

                    myClient.DownloadFile(FIURL.Replace("~", String.Join(",", pLayers.ToArray)), OutF)
                    OutgoingFileExt = myClient.ResponseHeaders("content-type").Split(";")(0).Split("/")(1)
                End If
                If File.Exists(OutF) Then
                    ' A zero-length answer counts as no results; the empty file keeps the name in
                    ' OutF, so FormClosed removes it.
                    If (New FileInfo(OutF)).Length > 0 Then
                        Rename(OutF, OutF & "." & OutgoingFileExt)
                    Else
                        StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                        WasOK = False
                        GoTo Finished
                    End If
                Else
                    StatusMessage = Config.Lang.getText4Key("FeatureInfo.NoResults")
                    WasOK = False
                    GoTo Finished
                End If
                ' Keeps OutF in step with the renamed file, so the browser and the close handler
                ' use the real path.
                OutF &= "." & OutgoingFileExt
                WasOK = True

            Catch ex As Exception
                StatusMessage = ex.Message
                WasOK = False
            Finally
                myClient.Dispose()
            End Try
        End If


' Handled outcomes jump here so that IdentFinished is raised once per call.
Finished:
        RaiseEvent IdentFinished(Me)

    End Sub
    ''' <summary>
    ''' XML mode reads Tables(0), so this needs DSInfo to hold at least one table.
    ''' </summary>
    Public Sub ShowIdentResult()
        If pgFI.Info_Format = "text/xml" Then
            gbInfo.Visible = True
            dgInfo.DataSource = DSInfo
            dgInfo.DataMember = DSInfo.Tables(0).TableName
            ' The labels hold the 1-based current table number and the total, and the navigation
            ' handlers use them as their state.
            lbAct.Text = 1
            lbTot.Text = DSInfo.Tables.Count
            tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
            ReviewActives()
        Else
            wb.Visible = True
            wb.Navigate(OutF)
        End If
    End Sub

    Private Sub wb_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) Handles wb.DocumentCompleted
        ' Removes the temporary file once it has loaded, so the close handler usually finds
        ' nothing left to delete.
        If File.Exists(wb.Url.LocalPath) Then File.Delete(wb.Url.LocalPath)

    End Sub


    ''' <summary>
    ''' Hidden attributes get no column, and the rest get display names from translatefield.
    ''' </summary>
    Private Function createDataTable(ByVal node As XmlNode) As DataTable
        createDataTable = New DataTable
        For i = 0 To node.Attributes.Count - 1
            If Not isHiddenField(node.Attributes.Item(i).Name) Then
                createDataTable.Columns.Add(translatefield(node.Attributes.Item(i).Name))
            End If
        Next

    End Function

    Private Sub addTableRow(ByVal node As XmlNode, ByVal DataTable As DataTable)
        ' values has one slot per column. Hidden attributes are skipped so that colIndex stays
        ' aligned with the columns.
        Dim values(DataTable.Columns.Count - 1) As String
        Dim colIndex As Integer = 0
        For i = 0 To node.Attributes.Count - 1
            If Not isHiddenField(node.Attributes.Item(i).Name) Then
                values(colIndex) = node.Attributes.Item(i).Value
                colIndex = colIndex + 1
            End If
        Next
        DataTable.Rows.Add(values)
    End Sub

    ''' <summary>
    ''' The name is lowercased before lookup, so only lowercase names in the configuration match;
    ''' with no hiddenfields node nothing is hidden.
    ''' </summary>
    Private Function isHiddenField(ByVal fieldname As String) As Boolean
        If Not IsNothing(Config.hiddenfields) Then
            If Config.hiddenfields.SelectNodes("./field[@name='" & fieldname.ToLower & "']").Count > 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The translated name is used only when exactly one field entry matches and it has exactly one
    ''' name for the current language; otherwise the raw attribute name is kept.
    ''' </summary>
    Private Function translatefield(ByVal fieldname As String) As String
        If Not IsNothing(Config.renamedfields) Then
            Dim dbfield As XmlNodeList = Config.renamedfields.SelectNodes("./field[@name='" & fieldname.ToLower & "']")
            If dbfield.Count = 1 Then
                Dim dbname As XmlNodeList = dbfield(0).SelectNodes("./name[@lang='" & Config.ActLang & "']")
                If dbname.Count = 1 Then
                    Return dbname(0).InnerText
                End If
            End If
        End If
        Return fieldname
    End Function
#Region "Navegación de layers - IDENT"
    Private Sub btPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPrev.Click
        ' The label text is converted to a number implicitly; e.g. "3" becomes "2", which selects
        ' Tables(1) and TableTitles(1). ReviewActives enables this button only above 1.
        lbAct.Text -= 1
        dgInfo.DataMember = DSInfo.Tables(CInt(lbAct.Text - 1)).TableName
        tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
        ReviewActives()
    End Sub

    Private Sub btNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext.Click
        ' Same as btPrev, moving forward; ReviewActives enables this button only while the current
        ' number is below the total.
        lbAct.Text += 1
        dgInfo.DataMember = DSInfo.Tables(CInt(lbAct.Text - 1)).TableName
        tbTableName.Text = TableTitles(CInt(lbAct.Text) - 1)
        ReviewActives()

    End Sub

    ''' <summary>
    ''' Prev is enabled above table 1 and Next below the total, so "1 of 1" disables both.
    ''' </summary>
    Private Sub ReviewActives()
        btPrev.Enabled = False
        btNext.Enabled = False
        If CInt(lbAct.Text) > 1 Then btPrev.Enabled = True
        If CInt(lbAct.Text) < CInt(lbTot.Text) Then btNext.Enabled = True

    End Sub

#End Region

    Private Sub featureInfoResponse_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        '---Eliminamos el fichero temporal si hay
        If Not String.IsNullOrEmpty(OutF) Then
            If File.Exists(OutF) Then
                ' Delete errors are ignored so that WindowClosed is still raised.
                Try
                    File.Delete(OutF)
                Catch ex As Exception
                End Try
            End If
        End If
        RaiseEvent WindowClosed(Me)
    End Sub
End Class
