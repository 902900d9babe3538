' Loads interface translations from XML files in a languages folder beside the executing assembly
' and applies them to Windows Forms controls. getAvailables scans that folder and lists each
' file's code, friendly name and file name. The constructor picks the file whose code matches, and
' LoadLang fills a sorted key-to-text map from its Item elements. setTexts walks a control tree,
' and getText4Key looks up single keys; both fall back to showing the key itself when no
' translation exists.
Imports System.Collections.Generic
Imports System.Xml
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Public Class Language
    Private pLanguageCode As String
    ReadOnly Property LanguageCode() As String
        Get
            Return pLanguageCode
        End Get
    End Property
    ''' <summary>
    ''' Set only by LoadLang; the constructor either loads it or throws, so the lookup methods can
    ''' rely on it.
    ''' </summary>
    Private Values As SortedDictionary(Of String, String)

    Private Shared Function getFileSource() As String
        Dim myexc As Assembly = Assembly.GetExecutingAssembly
        ' Cuts the last separator-delimited segment (the file name) off the assembly path, keeping the
        ' trailing separator. For example, "C:\app\lib.dll" becomes "C:\app\languages\".
        Return myexc.Location.Substring(0, myexc.Location.Length - myexc.Location.Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.None)(myexc.Location.Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.None).GetUpperBound(0)).Length) & "languages" & IO.Path.DirectorySeparatorChar
    End Function

    Public Shared Function getAvailables() As DataSet
        Dim myds As New DataSet
        Dim mydt As DataTable = myds.Tables.Add("Languages")
        Dim values(2) As String
        mydt.Columns.Add("LangCode")
        mydt.Columns.Add("LangName")
        mydt.Columns.Add("LangFile")
        Dim myfiles() As String = Directory.GetFiles(getFileSource, "*.xml")
        For i As Integer = 0 To myfiles.GetUpperBound(0)
            Dim mydoc As New XmlDocument
            mydoc.Load(myfiles(i))
            Dim mynode As XmlNode = mydoc.SelectSingleNode("/Language")
            ' Files whose root element is not Language are skipped rather than reported.
            If mynode IsNot Nothing AndAlso mynode.Name = "Language" Then
                values(0) = mynode.Attributes("code").Value
                values(1) = mynode.Attributes("friendlyname").Value
                ' Keeps only the file name, e.g. "C:\app\languages\de.xml" gives "de.xml";
                ' LoadLang later prefixes the folder again.
                values(2) = myfiles(i).Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.None)(myfiles(i).Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.None).GetUpperBound(0))
                mydt.Rows.Add(values)
            End If
        Next
        Return myds
    End Function

    Public Sub New(ByVal LangCode As String)
        For Each mydr As DataRow In getAvailables().Tables(0).Rows
            ' Both sides are lowercased, so "DE" finds a file coded "de"; if two files share a
            ' code, the first one listed wins.
            If mydr("LangCode").ToString.ToLower = LangCode.ToLower Then
                LoadLang(mydr("langfile").ToString)
                Exit Sub
            End If
        Next
        Throw New Exception("The requested language ''" & LangCode & "'' is not available, please choose another language.")
    End Sub

    Private Sub LoadLang(ByVal FileName As String)
        Dim mydoc As New XmlDocument
        mydoc.Load(getFileSource() & FileName)
        ' The stored code comes from the file, so it keeps the file's casing rather than the
        ' caller's.
        pLanguageCode = mydoc.SelectSingleNode("/Language").Attributes("code").Value
        Dim mynodes As XmlNodeList = mydoc.SelectNodes("/Language/Item")
        Values = New SortedDictionary(Of String, String)
        For i As Integer = 0 To mynodes.Count - 1
            ' Add throws on a repeated key, so keys must be unique within a file.
            Values.Add(mynodes(i).Attributes("key").Value, mynodes(i).InnerText)
        Next
    End Sub

    Public Sub setTexts(ByVal ParentControl As Control, Optional ByVal ToolTip As ToolTip = Nothing)
        Dim iobj
        For Each iobj In ParentControl.Controls
            If Not IsNothing(iobj.tag) AndAlso TypeOf (iobj.tag) Is String Then
                If iobj.Tag <> "" Then
                    If Values.ContainsKey(iobj.Tag) Then
                        iobj.Text = Values(iobj.Tag)
                    Else
                        iobj.Text = iobj.Tag
                    End If
                End If
                If Not IsNothing(ToolTip) Then
                    ' Tooltips use the tag plus ".tip", e.g. "btnSave.tip"; when that entry is
                    ' absent, the tooltip is cleared.
                    If Values.ContainsKey(iobj.Tag & ".tip") Then
                        ToolTip.SetToolTip(iobj, Values(iobj.Tag & ".tip"))
                    Else
                        ToolTip.SetToolTip(iobj, "")
                    End If
                End If
            End If
            ' Recursion happens whether or not the parent had a tag, so controls inside untagged
            ' panels are still translated.
            If iobj.Controls.Count > 0 Then
                setTexts(CType(iobj, Control), ToolTip)
            End If
        Next
    End Sub

    Public Function getText4Key(ByVal Key As String) As String
        If Values.ContainsKey(Key) Then
            Return Values(Key)
        Else
            Return Key
        End If
    End Function

End Class
