' Turns a byte count into a readable size string, using 1024-based units and picking the largest
' unit the value reaches. The three functions share no state. SizeToFormatted and GetFileSize take
' their unit text from application resources, while GetOutPutSizeString appends fixed suffixes and
' adds a terabyte step.
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Cryptography
Imports System.Reflection
Public Module SizeHelper
	Public Function SizeToFormatted(bytes As Long) As String
		Dim FormattedOutput As String

		' Thresholds are 2^30, 2^20 and 2^10, and reaching one exactly selects the larger unit, so
		' 1024 bytes uses the kilobyte template.
		If bytes >= 1073741824 Then
			FormattedOutput = String.Format(My.Resources.SizeHelper_File_Size_Giga_Byte, bytes / CDbl(1073741824), bytes Mod 102.4)
		ElseIf bytes >= 1048576 Then
			FormattedOutput = String.Format(My.Resources.SizeHelper_File_Size_Mega_Byte, bytes / 1048576, bytes Mod 102.4)
		ElseIf bytes >= 1024 Then
			FormattedOutput = String.Format(My.Resources.SizeHelper_File_Size_Kilo_Byte, bytes / 1024.0)
		Else
			FormattedOutput = String.Format(My.Resources.SizeHelper_File_Size_Byte, bytes)
		End If

		Return FormattedOutput

	End Function
	Public Function GetFileSize(ByVal bytes As Long) As String
		Dim size As Single
		Dim unit As String

		If bytes >= 1073741824 Then
			size = bytes / 1073741824.0F
			unit = My.Resources.FileSize_GB
		ElseIf bytes >= 1048576 Then
			size = bytes / 1048576.0F
			unit = My.Resources.FileSize_MB
		ElseIf bytes >= 1024 Then
			size = bytes / 1024.0F
			unit = My.Resources.FileSize_KB
		Else
			size = bytes
			unit = ""
		End If
		' Single precision, two decimals: 1536 gives "1.50" plus the KB text, and 512 gives
		' "512.00" with no unit.
		Return size.ToString("f2") & unit
	End Function

	Public Function GetOutPutSizeString(ByVal len As Double) As String
		Dim ret As String
		Dim sel As Integer
		' Boundaries here are inclusive, unlike the other two functions, so exactly 1024 prints
		' "1024 B" and 1048576 prints "1024.00 KB"; negative lengths fall into the byte case.
		If len <= 1024 Then
			sel = 0
		ElseIf len <= 1048576 Then
			sel = 1
		ElseIf len <= 1073741824 Then
			sel = 2
		ElseIf len <= 1099511627776 Then
			sel = 3
		Else
			sel = 4
		End If

		Select Case sel
			Case 0
				ret = len.ToString("F0") & " B"
			Case 1
				ret = (len / 1024).ToString("F2") & " KB"
			Case 2
				ret = (len / 1024 / 1024).ToString("F2") & " MB"
			Case 3
				ret = (len / 1024 / 1024 / 1024).ToString("F2") & " GB"
			Case 4
				ret = (len / 1024 / 1024 / 1024 / 1024).ToString("F2") & " TB"

		End Select
		Return ret

	End Function
	
End Module
