Namespace pRoMiSeLanguage

    ''' <summary>
    ''' Holds one matched element's text in Lang.
    ''' </summary>
    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage

        ' Purpose  : คำแปลของหน้า (pageID) กลุ่ม (groupID) ในภาษา langID เรียงตาม TextID; textID = -1 คือทุกข้อความ
        Public Shared Function ListLangInfo(ByVal pageID As Integer, ByVal groupID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal xmlPath As String) As List(Of Language_Data)
            ' Loads the XML file on every call and keeps Text elements whose PageID, GroupID and
            ' LangID match; textID -1 lifts the TextID filter, yet TextID still orders the result,
            ' and a non-numeric attribute makes CInt throw.
            Return (From t In XDocument.Load(xmlPath).Root.Elements("Text")
                    Where CInt(t.@PageID) = pageID AndAlso CInt(t.@GroupID) = groupID AndAlso CInt(t.@LangID) = langID _
                          AndAlso (textID = -1 OrElse CInt(t.@TextID) = textID)
                    Order By CInt(t.@TextID)
                    Select New Language_Data With {.Lang = t.Value}).ToList()
        End Function
    End Class

End Namespace
