Imports Microsoft.Office.Core
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

Partial Module COMJB7_TransPPBook

    ''' <summary>
    ''' Translates the shapes drawn inside a chart, then the chart title one LF-separated segment
    ''' at a time, as TransAutoShape_Sub does for a shape. There is no error handler here, so an
    ''' error reaches the caller's. Returns False when a SmartArt, shape, group or chart inside
    ''' fails, or the engine fails on the title.
    ''' </summary>
    Public Function TransAutoShape_Chart(ByVal shapeObj As PowerPoint.Shape) As Boolean   'V1.03
        Dim txtShape As PowerPoint.Shape
        Dim strCopy As String = ""
        Dim lpCount As Long = 1
        Dim lpRet As Long
        Dim lpWord As Long
        Dim lpHint As Long = 0
        Dim lpOutput As Long
        Dim strOnePara As String
        Dim lpTimes As Long
        Dim bFoundFlag As Boolean

        For Each txtShape In shapeObj.Chart.Shapes
            If txtShape.Type = MsoShapeType.msoGroup Then
                If TransAutoShape_Group(txtShape) = False Then
                    Return False
                End If
            ElseIf txtShape.Type = MsoShapeType.msoChart Then
                If TransAutoShape_Chart(txtShape) = False Then
                    Return False
                End If
            ElseIf txtShape.Type = MsoShapeType.msoSmartArt Then
                If TransAutoShape_SmartArt(txtShape) = False Then
                    Return False
                End If
            ElseIf txtShape.Type = MsoShapeType.msoComment Or txtShape.Type = MsoShapeType.msoTextBox Or txtShape.Type = MsoShapeType.msoAutoShape Or txtShape.Type = MsoShapeType.msoCallout Then
                If TransAutoShape_Sub(txtShape) = False Then
                    Return False
                End If
            End If
        Next

        If shapeObj.Chart.HasTitle Then
            lpWord = shapeObj.Chart.ChartTitle.Characters().Count
            If lpWord <= 0 Then Return True
            While lpCount <= lpWord
                bFoundFlag = False
                For lpTimes = lpCount To lpWord
                    If shapeObj.Chart.ChartTitle.Characters(lpTimes, 1).Text = vbLf Then
                        bFoundFlag = True
                        Exit For
                    End If
                Next lpTimes
                ' An empty segment keeps only its LF.
                If lpTimes > lpCount Then
                    lpRet = lpTimes - lpCount
                    If Not bFoundFlag Then lpRet = lpRet + 1

                    strOnePara = shapeObj.Chart.ChartTitle.Characters(lpCount, lpRet).Text
                    My.Computer.Clipboard.Clear()
                    My.Computer.Clipboard.SetText(strOnePara)
                    lpOutput = JSWordClipTransClip(L_Select(regDataNew.nCJJC_Sel), 1, 2)
                    If lpOutput < 0 Then
                        Return False
                    End If
                    strOnePara = My.Computer.Clipboard.GetText()
                    My.Computer.Clipboard.Clear()

                    ' The text before the first NUL, without a trailing LF and then a trailing CR.
                    If Len(strOnePara) > 0 Then
                        For lpHint = 1 To Len(strOnePara)
                            If Asc(Mid(strOnePara, lpHint, 1)) = 0 Then Exit For
                        Next lpHint
                        If lpHint > 0 Then lpHint = lpHint - 1
                        If Asc(Mid(strOnePara, lpHint, 1)) = 10 Then lpHint = lpHint - 1
                        If Asc(Mid(strOnePara, lpHint, 1)) = 13 Then lpHint = lpHint - 1
                    End If
                    strCopy = strCopy & Left(strOnePara, lpHint)
                    If (lpRet + lpCount < lpWord) Then
                        strCopy = strCopy & vbLf
                    End If
                Else
                    strCopy = strCopy & vbLf
                End If
                lpCount = lpTimes + 1
            End While
            ' The whole title is replaced at once and takes one font.
            shapeObj.Chart.ChartTitle.Characters().Text = strCopy
            shapeObj.Chart.ChartTitle.Characters().Font.Name = L_Select_Font(regDataNew.nCJJC_Sel, 1)
        End If
        Return True
    End Function            'V1.03

End Module
