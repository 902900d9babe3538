' Builds the list of configured searches from XML files in a source folder, loading everything as
' soon as it is constructed. searches.xml names each search and its levels, lang.xml supplies
' translated titles, and relations.xml gives each search's nested tree of item ids. One data file
' per level supplies each item's names and bounding box, and nesting depth picks the level file.
' Every read goes through GetDataFromUrl, so each file is fetched only once.
Imports System.IO
Imports System.Net
Imports System.Xml

Public Class Searches
    Private pSearches As New Collection
    Private pSourcePath As String

    Sub New(SourcePath As String)
        pSourcePath = SourcePath

        ' A trailing separator lets file names be appended directly; on Windows "C:\data" becomes
        ' "C:\data\" before "searches.xml" is added.
        If pSourcePath.EndsWith(IO.Path.DirectorySeparatorChar) = False Then pSourcePath += IO.Path.DirectorySeparatorChar

        LoadMain()
    End Sub

#Region "Main Loading"
    Private Sub LoadMain()
        ' These settings are process-wide: only server certificates with no policy errors are
        ' accepted, and connections use TLS 1.1 or 1.2. Each loader below sets them again before
        ' it reads.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors)
                                                                                  Return policyErrors = System.Net.Security.SslPolicyErrors.None
                                                                              End Function
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

        ' Load the main searches file
        If IO.File.Exists(pSourcePath & "searches.xml") Then
            ' This runs only when a local searches.xml exists; otherwise the collection stays
            ' empty.
            Dim doc As XmlDocument
            doc = GenericFunctions.GetDataFromUrl(pSourcePath & "searches.xml")
            Dim nav = doc.CreateNavigator
            nav.MoveToChild(XPath.XPathNodeType.Element)
            ' The root element may name a WebSource; because "searches.xml" is appended to it
            ' directly, it needs its own trailing separator.
            Dim webSource As String = nav.GetAttribute("WebSource", String.Empty)
            If String.IsNullOrEmpty(webSource) = False Then
                Try
                    doc = GenericFunctions.GetDataFromUrl(webSource & "searches.xml")
                    ' Switching the path here makes lang.xml, relations.xml and the level files
                    ' come from the web source; if the fetch throws, the local document and path
                    ' are kept.
                    pSourcePath = webSource
                Catch ex As Exception
                    'If they fail, simply use the "local" or \source version.
                End Try
            End If

            Dim searches As XmlNodeList = doc.SelectNodes("/searches/search")
            For i As Integer = 0 To searches.Count - 1
                Dim ID As Integer = GenericFunctions.PunComa(searches(i).Attributes("id").Value)
                Dim Visible As Boolean = False
                ' Visibility is true only for a case-insensitive "true"; each search element needs
                ' both id and isVisible attributes.
                If searches(i).Attributes("isVisible").Value.ToLower = "true" Then Visible = True
                Dim levels As XmlNodeList = searches(i).SelectNodes("./level")
                Dim lvls As New Dictionary(Of Integer, String)
                Dim lvlNms As New Dictionary(Of Integer, Dictionary(Of String, String))
                For l As Integer = 0 To levels.Count - 1
                    ' The level id text becomes an Integer key. lvls keeps the data file name for
                    ' relation lookups, lvlNms keeps the names read from that file, and a repeated
                    ' level id throws.
                    lvls.Add(levels(l).Attributes("id").Value, levels(l).Attributes("data").Value)
                    lvlNms.Add(levels(l).Attributes("id").Value, getLevelNames(levels(l).Attributes("data").Value))
                Next
                ' Relations are walked from level 1, so a search that has relations must define a
                ' level whose id is 1.
                Dim srch As New Search(ID, Visible, getTraductions(ID), lvlNms)

                ' Load the relations
                LoadRelations(srch, lvls, 1)

                ' Add the search object to the collection.
                pSearches.Add(srch, ID)
            Next
        End If
    End Sub

    Private Function getLevelNames(fileName As String) As Dictionary(Of String, String)
        Dim lvlNames As New Dictionary(Of String, String)
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors)
                                                                                  Return policyErrors = System.Net.Security.SslPolicyErrors.None
                                                                              End Function
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

        Dim doc As XmlDocument
        doc = GenericFunctions.GetDataFromUrl(pSourcePath & fileName & ".xml")
        ' Maps each /list/name element's lang attribute to its text; a repeated lang throws.
        Dim nameNodes As XmlNodeList = doc.SelectNodes("/list/name")
        For n As Integer = 0 To nameNodes.Count - 1
            lvlNames.Add(nameNodes(n).Attributes("lang").Value, nameNodes(n).InnerText)
        Next
        Return lvlNames
    End Function

    Private Function getTraductions(searchID As Integer) As Dictionary(Of String, String)
        Dim traductions As New Dictionary(Of String, String)
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors)
                                                                                  Return policyErrors = System.Net.Security.SslPolicyErrors.None
                                                                              End Function
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

        Dim doc As XmlDocument
        doc = GenericFunctions.GetDataFromUrl(pSourcePath & "lang.xml")
        ' For searchID 3 this selects /lang/search/traduction[../@id=3]; each lang attribute
        ' becomes the key for that element's value attribute.
        Dim traductionNodes As XmlNodeList = doc.SelectNodes("/lang/search/traduction[../@id=" & searchID & "]")
        For n As Integer = 0 To traductionNodes.Count - 1
            traductions.Add(traductionNodes(n).Attributes("lang").Value, traductionNodes(n).Attributes("value").Value)
        Next
        Return traductions
    End Function

    Private Sub LoadRelations(ByVal srch As Search, ByVal DictLvls As Dictionary(Of Integer, String), ByVal CurLevel As Integer)
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors)
                                                                                  Return policyErrors = System.Net.Security.SslPolicyErrors.None
                                                                              End Function
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12

        Dim doc As XmlDocument
        doc = GenericFunctions.GetDataFromUrl(pSourcePath & "relations.xml")
        ' Only relation elements under the matching search element are read. Each becomes a
        ' top-level entry of the search's Relations, keyed by its id, and a repeated id throws.
        Dim rels As XmlNodeList = doc.SelectNodes("/relations/search/relation[../@id=" & srch.ID & "]")
        For i As Integer = 0 To rels.Count - 1
            Dim rel As Relation
            ' A level id that is absent from the levels map throws KeyNotFoundException here.
            rel = getItem(DictLvls(CurLevel), rels(i).Attributes("id").Value)
            ' Any child node triggers descent, but only related elements are read below it.
            If rels(i).ChildNodes.Count > 0 Then
                loadSubRelations(rel, rels(i), CurLevel + 1, DictLvls)
            End If
            srch.Relations.Add(rels(i).Attributes("id").Value, rel)

        Next
    End Sub

    ''' <summary>
    ''' Recursively attaches each related child of mainNode to mainRelation, one level deeper per
    ''' nesting step; a related inside a related inside a relation is looked up in level 3's file.
    ''' </summary>
    Private Sub loadSubRelations(ByVal mainRelation As Relation, ByVal mainNode As XmlNode, ByVal CurLevel As Integer, ByVal DictLvls As Dictionary(Of Integer, String))
        Dim relateds As XmlNodeList = mainNode.SelectNodes("./related")
        For i As Integer = 0 To relateds.Count - 1
            Dim rel As Relation
            rel = getItem(DictLvls(CurLevel), relateds(i).Attributes("id").Value)
            If relateds(i).ChildNodes.Count > 0 Then
                loadSubRelations(rel, relateds(i), CurLevel + 1, DictLvls)
            End If
            mainRelation.Relateds.Add(relateds(i).Attributes("id").Value, rel)
        Next
    End Sub

    ''' <summary>
    ''' Builds a Relation from the item with the given id in a level data file. The item must be
    ''' present, along with a boundingbox that has an epsg attribute and xmin, ymin, xmax and ymax
    ''' children, or reading them throws.
    ''' </summary>
    Private Function getItem(sourceFile As String, itemID As String) As Relation
        System.Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, policyErrors As System.Net.Security.SslPolicyErrors)
                                                                                  Return policyErrors = System.Net.Security.SslPolicyErrors.None
                                                                              End Function
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        Dim doc As XmlDocument
        ' Because of the document cache, each level file is read once however many items are
        ' looked up in it.
        doc = GenericFunctions.GetDataFromUrl(pSourcePath & sourceFile & ".xml")
        ' The id is placed inside single quotes in the XPath, so it must not contain one itself.
        Dim item As XmlNode = doc.SelectSingleNode("/list/item[@id='" & itemID & "']")
        Dim rel As New Relation
        rel.ID = item.Attributes("id").Value

        Dim names = item.SelectNodes("./name")
        For i As Integer = 0 To names.Count - 1
            rel.Names.Add(names(i).Attributes("lang").Value, names(i).InnerText)
        Next

        Dim bbox As XmlNode = item.SelectSingleNode("./boundingbox")
        rel.EPSG = bbox.Attributes("epsg").Value
        ' Coordinates go through PunComa, so either decimal mark is accepted and non-numeric text
        ' becomes 0.
        rel.BoundingBox.Create(GenericFunctions.PunComa(bbox.SelectSingleNode("./xmin").InnerText),
                               GenericFunctions.PunComa(bbox.SelectSingleNode("./ymin").InnerText),
                               GenericFunctions.PunComa(bbox.SelectSingleNode("./xmax").InnerText),
                               GenericFunctions.PunComa(bbox.SelectSingleNode("./ymax").InnerText))

        Return rel
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' An Integer lookup in a Collection is by position starting at 1, not by the search id used as
    ''' the key when loading.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Search
        Get
            Return pSearches(Index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return pSearches.Count
        End Get
    End Property
#End Region

#Region "Adders & Removers"
    Public Sub Add(ByVal search As Search)
        pSearches.Add(search)
    End Sub
    ''' <summary>
    ''' Removes by 1-based position; later items shift down by one.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        pSearches.Remove(Index)
    End Sub
#End Region
End Class
