' Decides from a set of code strings whether a record qualifies, returning True only for
' particular combinations of Yuhyung with jbGu, sjGu or boGu and related flags.
Imports pelnodexModels
Imports pelnodexModels.clsEnum
Imports ixdeRelStructure
Imports pelnodexVarSetup.clsVar
Imports pelnodexModCommon.clsModCommon


Partial Public Class clsCalculate
    Private Function bigupCodeCheck(Yuhyung As String, Gongsang As String, Jongbl As String, boGu As String, jbGu As String, sjGu As String, Bohoon As String, Bigup As String) As Boolean
		' Every argument is trimmed before comparison, and the result stays False unless a
		' matching branch sets it.
		bigupCodeCheck = False
		Select Case Trim(Yuhyung)
			' Yuhyung "07" looks only at jbGu, and "08" only at sjGu.
			Case "07"
				Select Case Trim(jbGu)
					Case "1", "3"
						bigupCodeCheck = True
				End Select
			Case "08"
				Select Case Trim(sjGu)
					Case "1", "3"
						bigupCodeCheck = True
				End Select
			Case Else
				' Gongsang wins over Jongbl: Gongsang "4", Jongbl "9", boGu "1", Bohoon "0" gives
				' True without consulting Bigup.
				If (Trim(Gongsang) = "4" Or Trim(Gongsang) = "7") Then
					If (Trim(boGu) = "1" Or Trim(boGu) = "3") And Trim(Bohoon) <> "1" Then
						bigupCodeCheck = True
					End If
				ElseIf (Trim(Jongbl) = "9") Then
					If (Trim(boGu) = "1" Or Trim(boGu) = "3") And Trim(Bigup) <> "1" Then
						bigupCodeCheck = True
					End If
				Else
					' With no Gongsang or Jongbl match, boGu "1" or "3" alone is enough.
					If Trim(boGu) = "1" Or Trim(boGu) = "3" Then
						bigupCodeCheck = True
					End If
				End If
		End Select
	End Function
End Class
