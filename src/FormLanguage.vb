' Localizes forms and messages from the file Language_ plus strLanguage in the startup folder.
' sLanguageControl passes each text meant for a form to sUpdateForm, which finds the named control
' at any depth. fMsg looks a message up by ID and falls back to the text it is given. Both turn §
' markers into line breaks. Without the file, forms keep their designer text.
Imports System.Xml
Imports System.IO

Public Class FormLanguage
    Public Shared Sub sLanguageControl(ByVal frmMe As Form)
        'Legge il file di linguaggio
        If File.Exists(Application.StartupPath & "\Language_" & strLanguage & ".xml") Then
            Dim filereader As New XmlTextReader(Application.StartupPath & "\Language_" & strLanguage & ".xml")
            ' Setting XmlResolver to Nothing stops the reader from fetching external resources
            ' such as DTDs named in the file.
            filereader.XmlResolver = Nothing
            Try
                While filereader.Read()
                    If filereader.NodeType = XmlNodeType.Element Then
                        If filereader.GetAttribute("form") = frmMe.Name Then
                            Dim strCommand As String
                            strCommand = filereader.GetAttribute("cmd")
                            Dim strText As String
                            ' ReadElementContentAsString moves the reader past the element, so the next
                            ' Read continues after it.
                            strText = filereader.ReadElementContentAsString
                            ' A cmd equal to the form's own Name retitles the form; any other
                            ' value is searched for among all nested controls.
                            If frmMe.Name = strCommand Then
                                frmMe.Text = strText
                            Else
                                For Each ctrl As Control In frmMe.Controls
                                    sUpdateForm(ctrl, strText, strCommand)
                                Next
                            End If
                        End If
                    End If
                End While
            Finally
                filereader.Close()
            End Try
        End If
    End Sub

    Public Shared Sub sUpdateForm(ByVal ctrlParent As Control, ByVal strValue As String, ByVal strName As String)
        If ctrlParent.Name = strName Then
            If ctrlParent.HasChildren Then
                ctrlParent.Text = strValue
            Else
                ' A matched leaf control gets § markers converted: "§§" becomes a blank line,
                ' otherwise each "§" becomes a line break; a matched container keeps the raw text.
                ctrlParent.Text = If(strValue.Contains("§§"), strValue.Replace("§§", vbCrLf + vbCrLf), strValue.Replace("§", vbCrLf))
            End If
        Else
            ' Containers are recursed into, so a match at any depth is found, and every sibling
            ' with the name gets the text.
            For Each ctrl As Control In ctrlParent.Controls
                If ctrl.HasChildren Then
                    sUpdateForm(ctrl, strValue, strName)
                Else
                    If strName = ctrl.Name Then
                        ' When "§§" is present only the pairs are replaced, so "a§§b§c" keeps its
                        ' lone § after the blank line.
                        If strValue.Contains("§§") Then
                            ctrl.Text = strValue.Replace("§§", vbCrLf + vbCrLf)
                        Else
                            If strValue.Contains("§") Then
                                ctrl.Text = strValue.Replace("§", vbCrLf)
                            Else
                                ctrl.Text = strValue
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Public Shared Function fMsg(ByVal strID As String, ByVal strMessage As String, Optional ByVal strPar1 As String = "", Optional ByVal strPar2 As String = "") As String
        ' The supplied text stays the result when the file is missing or no element has this ID;
        ' only the first matching element is used.
        fMsg = strMessage

        'Legge il file di linguaggio
        If File.Exists(Application.StartupPath & "\Language_" & strLanguage & ".xml") Then
            Dim filereader As New XmlTextReader(Application.StartupPath & "\Language_" & strLanguage & ".xml")
            filereader.XmlResolver = Nothing
            Try
                While filereader.Read()
                    If filereader.NodeType = XmlNodeType.Element Then
                        If filereader.GetAttribute("ID") = strID Then
                            fMsg = filereader.ReadElementContentAsString
                            Exit While
                        End If
                    End If
                End While
            Finally
                filereader.Close()
            End Try
        End If

        'Sostituisce eventuali 
        If strPar1 <> "" Then
            ' Parameters go in before § conversion, so markers inside them convert too; an empty
            ' parameter leaves "#1" in place. Example: fMsg("20044", "Timeout on WIN#1", "042")
            ' with no file gives "Timeout on WIN042".
            fMsg = fMsg.Replace("#1", strPar1)
        End If

        If strPar2 <> "" Then
            fMsg = fMsg.Replace("#2", strPar2)
        End If

        If fMsg.Contains("§§") Then
            fMsg = fMsg.Replace("§§", vbCrLf + vbCrLf)
        Else
            If fMsg.Contains("§") Then
                fMsg = fMsg.Replace("§", vbCrLf)
            End If
        End If
    End Function

End Class
