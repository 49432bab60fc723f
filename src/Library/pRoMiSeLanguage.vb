Imports System.Xml.Linq

Namespace pRoMiSeLanguage

    Public Class Language_Data
        Public Lang As String = ""
    End Class

    Public Class pRoMiSeLanguage
        'The texts of a form's section in one language, in the file's order; textID -1 gives them all.
        Public Shared Function ListLangInfo(ByVal formID As Integer, ByVal sectionID As Integer, ByVal textID As Integer, ByVal langID As Integer, ByVal fileName As String) As List(Of Language_Data)
            Return (From x In XDocument.Load(fileName).Root.<Form>.<Section>.<Text>
                    Where CInt(x.Parent.Parent.@ID) = formID AndAlso CInt(x.Parent.@ID) = sectionID AndAlso CInt(x.@LangID) = langID AndAlso (textID = -1 OrElse CInt(x.@ID) = textID)
                    Select New Language_Data With {.Lang = x.Value}).ToList()
        End Function
    End Class

End Namespace
