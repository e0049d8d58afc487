Imports CommonUtility.LicenseMgr.ActivateKeys
Imports System.Runtime.InteropServices

Namespace LicenseMgr.ActivateKeys
	Public Class ActivateKey

		''' <summary>
		''' Held for the instance when passed to the second constructor.
		''' </summary>
		Private _activateModel As ActivateModel
		''' <summary>
		''' Set to empty by InitIDPosition; VerifyKey searches it to turn id1, id2 and two key
		''' characters into table indexes.
		''' </summary>
		Private _verifyString As String = ""
		''' <summary>
		''' Maps the indexes 0 to 30 to one-character strings, and VerifyKey turns a found index
		''' into a search string through it. It is filled once per instance; a second InitIDPosition
		''' call on the same instance would throw, because Add rejects a duplicate key.
		''' </summary>
		Private idPosition As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
		''' <summary>
		''' _d1 to _d20 hold the index that SearchPosition found for each of the twenty key
		''' characters, or -1 when the character was not found.
		''' </summary>
		Private _d1 As Integer
		Private _d2 As Integer
		Private _d3 As Integer
		Private _d4 As Integer
		Private _d5 As Integer
		Private _d6 As Integer
		Private _d7 As Integer
		Private _d8 As Integer
		Private _d9 As Integer
		Private _d10 As Integer
		Private _d11 As Integer
		Private _d12 As Integer
		Private _d13 As Integer
		Private _d14 As Integer
		Private _d15 As Integer
		Private _d16 As Integer
		Private _d17 As Integer
		Private _d18 As Integer
		Private _d19 As Integer
		Private _d20 As Integer
		''' <summary>
		''' _d1_Char to _d20_Char hold the twenty characters that WriteKeyString reads from the
		''' license code, each as a one-character string.
		''' </summary>
		Private _d1_Char As String
		Private _d2_Char As String
		Private _d3_Char As String
		Private _d4_Char As String
		Private _d5_Char As String
		Private _d6_Char As String
		Private _d7_Char As String
		Private _d8_Char As String
		Private _d9_Char As String
		Private _d10_Char As String
		Private _d11_Char As String
		Private _d12_Char As String
		Private _d13_Char As String
		Private _d14_Char As String
		Private _d15_Char As String
		Private _d16_Char As String
		Private _d17_Char As String
		Private _d18_Char As String
		Private _d19_Char As String
		Private _d20_Char As String
		''' <summary>
		''' These are the search strings picked from idPosition during VerifyKey, and each later key
		''' character is looked up in one of them.
		''' </summary>
		Private _keyCharString1 As String
		Private _keyCharString2 As String
		Private _keyCharString3 As String = ""

		''' <summary>
		''' Windows tick count in milliseconds, used only as a fallback seed when GUID seeding
		''' fails.
		''' </summary>
		Public Declare Function GetTickCount Lib "kernel32" () As Integer

		Public Sub New()
			Me.InitIDPosition()
		End Sub

		''' <summary>
		''' Both constructors fill idPosition, so an instance is ready for VerifyKey either way.
		''' </summary>
		Public Sub New(ByVal activateItem As ActivateModel)
			Me._activateModel = activateItem
			Me.InitIDPosition()
		End Sub

		Private Sub InitIDPosition()
			Me._verifyString = ""
			Me.idPosition.Add(0, "v")
			Me.idPosition.Add(1, "q")
			Me.idPosition.Add(2, "t")
			Me.idPosition.Add(3, "v")
			Me.idPosition.Add(4, "x")
			Me.idPosition.Add(5, "u")
			Me.idPosition.Add(6, "w")
			Me.idPosition.Add(7, "q")
			Me.idPosition.Add(8, "r")
			Me.idPosition.Add(9, "T")
			Me.idPosition.Add(10, "G")
			Me.idPosition.Add(11, "h")
			Me.idPosition.Add(12, "m")
			Me.idPosition.Add(13, "n")
			Me.idPosition.Add(14, "o")
			Me.idPosition.Add(15, "p")
			Me.idPosition.Add(16, "C")
			Me.idPosition.Add(17, "D")
			Me.idPosition.Add(18, "B")
			Me.idPosition.Add(19, "R")
			Me.idPosition.Add(20, "U")
			Me.idPosition.Add(21, "V")
			Me.idPosition.Add(22, "W")
			Me.idPosition.Add(23, "a")
			Me.idPosition.Add(24, "S")
			Me.idPosition.Add(25, "X")
			Me.idPosition.Add(26, "Y")
			Me.idPosition.Add(27, "Z")
			Me.idPosition.Add(28, "G")
			Me.idPosition.Add(29, "b")
			Me.idPosition.Add(30, "F")
		End Sub

		''' <summary>
		''' Seeds a new Random from a fresh GUID hash on every call, so values do not repeat when
		''' calls come in quick succession.
		''' </summary>
		Private Function GetRandom(ByVal cMaxValue As Integer) As Integer
			Dim num As Integer = 0
			Try
				Dim guid As Guid = Guid.NewGuid
				num = New Random(guid.GetHashCode).Next
			Catch exception As Exception
				num = New Random(ActivateKey.GetTickCount).Next
			End Try
			' Next is never negative, so the result lies in 0 to cMaxValue - 1; for example, 1000
			' Mod 31 gives 8. A cMaxValue of 0 throws DivideByZeroException.
			Return (num Mod cMaxValue)
		End Function

		''' <summary>
		''' Draws random values below key until one leaves remainder modeTarget when divided by
		''' modePara. For example, key 31, modePara 4 and modeTarget 1 returns one of 1, 5, 9 … 29.
		''' </summary>
		Private Function Encryption(ByVal key As Integer, ByVal modePara As Integer, ByVal modeTarget As Integer) As Integer
			Dim num As Integer
			Dim num2 As Integer = Me.GetRandom(key)
			' The loop ends only if some value below key meets the remainder, so callers must pass
			' a reachable modeTarget.
			Do While (num2 Mod modePara) <> modeTarget
				num2 = Me.GetRandom(key)
			Loop
			num = num2
			Return num
		End Function

		''' <summary>
		''' Returns the first index of c within the first min(length, src.Length) characters, or -1
		''' when c is absent. A null src is treated as empty. For example, 'B' in "ABC" with length
		''' 31 gives 1.
		''' </summary>
		Private Function SearchPosition(ByVal c As Char, ByVal src As String, ByVal length As Integer) As Integer
			Dim high As Integer = (Math.Min(length, If(src Is Nothing, 0, src.Length)) - 1)
			Dim low As Integer = 0
			Do While (low <= high)
				If (src.Chars(low) = c) Then
					Return low
				End If
				low = (low + 1)
			Loop
			Return -1
		End Function

		''' <summary>
		''' Returns the character at index as a string, or "0" when keyString is null or empty or
		''' when index is not below maxLength.
		''' </summary>
		Private Function GetD(ByVal index As Integer, ByVal keyString As String, ByVal maxLength As Integer) As String
			Dim c As Char
			If Not String.IsNullOrEmpty(keyString) AndAlso index < maxLength Then
				c = keyString.Chars(index)
				Return c.ToString
			End If
			Return "0"
		End Function

		Public Function GenerateKey(ByVal id1 As Char, ByVal id2 As Char) As String

		End Function

		''' <summary>
		''' Returns a KeyState whose Valid flag stays False on every early exit. Only a code that
		''' passes every lookup and the final checksum gets its fields filled.
		''' </summary>
		Public Function VerifyKey(ByVal id1 As Char, ByVal id2 As Char, ByVal licenseCode As String) As KeyState
			Dim keyState As KeyState
			Dim checkCode As Integer

			keyState = New KeyState
			keyState.Valid = False
			If String.IsNullOrEmpty(licenseCode) Then
				Return keyState
			End If

			' Uppercasing and trimming happen before the length test, so surrounding spaces and
			' letter case do not cause a rejection.
			licenseCode = licenseCode.ToUpper.Trim
			If licenseCode.Length <> 24 Then
				Return keyState
			End If

			' WriteKeyString indexes up to position 23, which the 24-character check above
			' guarantees.
			Me.WriteKeyString(licenseCode)

			' id1's position in _verifyString chooses the first search string. The first key
			' character must then sit at index 0 of that string.
			Me._d1 = Me.SearchPosition(id1, Me._verifyString, 31)
			If Not Me.idPosition.ContainsKey(Me._d1) Then
				Return keyState
			End If
			Me._keyCharString1 = Me.idPosition(Me._d1)
			Me._d1 = Me.SearchPosition(Me._d1_Char.Chars(0), Me._keyCharString1, 31)
			If Me._d1 <> 0 Then
				Return keyState
			End If

			' id2 chooses the second search string in the same way, and the second key character
			' must be found at index 30 of it.
			Me._d2 = Me.SearchPosition(id2, Me._verifyString, 31)
			If Not Me.idPosition.ContainsKey(Me._d2) Then
				Return keyState
			End If
			Me._keyCharString2 = Me.idPosition(Me._d2)
			Me._d2 = Me.SearchPosition(Me._d2_Char.Chars(0), Me._keyCharString2, 31)
			If Me._d2 <> 30 Then
				Return keyState
			End If

			' The third key character chooses the third search string, which then decodes _d10 to
			' _d16 and _d19.
			Me._d3 = Me.SearchPosition(Me._d3_Char.Chars(0), Me._verifyString, 31)
			If Not Me.idPosition.ContainsKey(Me._d3) Then
				Return keyState
			End If
			Me._keyCharString3 = Me.idPosition(Me._d3)
			Me._d4 = Me.SearchPosition(Me._d4_Char.Chars(0), Me._keyCharString2, 31)
			Me._d5 = Me.SearchPosition(Me._d5_Char.Chars(0), Me._keyCharString1, 31)
			Me._d6 = Me.SearchPosition(Me._d6_Char.Chars(0), Me._keyCharString1, 31)
			Me._d7 = Me.SearchPosition(Me._d7_Char.Chars(0), Me._keyCharString1, 31)
			Me._d8 = Me.SearchPosition(Me._d8_Char.Chars(0), Me._keyCharString2, 31)
			Me._d9 = Me.SearchPosition(Me._d9_Char.Chars(0), Me._keyCharString2, 31)
			Me._d10 = Me.SearchPosition(Me._d10_Char.Chars(0), Me._keyCharString3, 31)
			Me._d11 = Me.SearchPosition(Me._d11_Char.Chars(0), Me._keyCharString3, 31)
			Me._d12 = Me.SearchPosition(Me._d12_Char.Chars(0), Me._keyCharString3, 31)
			Me._d13 = Me.SearchPosition(Me._d13_Char.Chars(0), Me._keyCharString3, 31)
			Me._d14 = Me.SearchPosition(Me._d14_Char.Chars(0), Me._keyCharString3, 31)
			Me._d15 = Me.SearchPosition(Me._d15_Char.Chars(0), Me._keyCharString3, 31)
			Me._d16 = Me.SearchPosition(Me._d16_Char.Chars(0), Me._keyCharString3, 31)

			' The checksum can be negative, because missed lookups add -1 and VB Mod keeps the
			' sign; -3 Mod 31 is -3. A sum of 70 gives 8.
			checkCode = (Me._d1 + Me._d2 + Me._d3 + Me._d4 + Me._d5 + Me._d6 + Me._d7 + Me._d8 + Me._d9 + Me._d10 + Me._d11 + Me._d12 + Me._d13 + Me._d14 + Me._d15 + Me._d16) Mod 31

			Me._d17 = Me.SearchPosition(Me._d17_Char.Chars(0), Me._keyCharString1, 31)
			Me._d18 = Me.SearchPosition(Me._d18_Char.Chars(0), Me._keyCharString2, 31)
			Me._d19 = Me.SearchPosition(Me._d19_Char.Chars(0), Me._keyCharString3, 31)
			Me._d20 = Me.SearchPosition(Me._d20_Char.Chars(0), Me._verifyString, 31)

			' All four trailing characters must decode to the same checksum value, each through a
			' different search string.
			If Me._d17 = checkCode AndAlso Me._d18 = checkCode AndAlso Me._d19 = checkCode AndAlso Me._d20 = checkCode Then
				' Each Mod keeps a field in a fixed range; for example, Activiate is 0 to 3 and
				' Quota is 0 to 9.
				keyState.Activiate = Me._d4 Mod 4
				keyState.License = Me._d5 Mod 5
				keyState.Quota = Me._d6 Mod 10
				keyState.Duration = Me._d7 Mod 9
				keyState.Timelimitation = Me._d8 Mod 4
				keyState.Versiolimitation = Me._d9 Mod 4
				keyState.Version1 = Me._d10 Mod 10
				keyState.Version2 = Me._d11 Mod 10
				keyState.Version3 = Me._d12 Mod 10
				' The year is an offset from 2017. Month and Day take the raw positions without
				' any Mod, so they are not limited to calendar ranges.
				keyState.Year = Me._d13 + 2017
				keyState.Month = Me._d14
				keyState.Day = Me._d15
				keyState.Valid = True
			End If
			Return keyState
		End Function

		''' <summary>
		''' Resets every per-key field to 0 or an empty string. It leaves idPosition and
		''' _verifyString as they are, so the instance can be used again without running
		''' InitIDPosition a second time.
		''' </summary>
		Public Sub CleanInitData()
			Me._d1 = 0
			Me._d2 = 0
			Me._d3 = 0
			Me._d4 = 0
			Me._d5 = 0
			Me._d6 = 0
			Me._d7 = 0
			Me._d8 = 0
			Me._d9 = 0
			Me._d10 = 0
			Me._d11 = 0
			Me._d12 = 0
			Me._d13 = 0
			Me._d14 = 0
			Me._d15 = 0
			Me._d16 = 0
			Me._d17 = 0
			Me._d18 = 0
			Me._d19 = 0
			Me._d20 = 0
			Me._d1_Char = ""
			Me._d2_Char = ""
			Me._d3_Char = ""
			Me._d4_Char = ""
			Me._d5_Char = ""
			Me._d6_Char = ""
			Me._d7_Char = ""
			Me._d8_Char = ""
			Me._d9_Char = ""
			Me._d10_Char = ""
			Me._d11_Char = ""
			Me._d12_Char = ""
			Me._d13_Char = ""
			Me._d14_Char = ""
			Me._d15_Char = ""
			Me._d16_Char = ""
			Me._d17_Char = ""
			Me._d18_Char = ""
			Me._d19_Char = ""
			Me._d20_Char = ""
			Me._keyCharString1 = ""
			Me._keyCharString2 = ""
			Me._keyCharString3 = ""
		End Sub

		''' <summary>
		''' Throws if p is outside src, so it relies on the caller's length check.
		''' </summary>
		Private Function GetSingleCharString(ByVal src As String, ByVal p As Integer) As String
			Return src.Chars(p).ToString
		End Function

		''' <summary>
		''' Reads 20 of the 24 characters and skips positions 4, 9, 14 and 19, so each group of four
		''' key characters is followed by one character that is never read.
		''' </summary>
		Private Sub WriteKeyString(ByVal licenseCode As String)
			Me._d1_Char = Me.GetSingleCharString(licenseCode, 0)
			Me._d2_Char = Me.GetSingleCharString(licenseCode, 1)
			Me._d3_Char = Me.GetSingleCharString(licenseCode, 2)
			Me._d4_Char = Me.GetSingleCharString(licenseCode, 3)
			Me._d5_Char = Me.GetSingleCharString(licenseCode, 5)
			Me._d6_Char = Me.GetSingleCharString(licenseCode, 6)
			Me._d7_Char = Me.GetSingleCharString(licenseCode, 7)
			Me._d8_Char = Me.GetSingleCharString(licenseCode, 8)
			Me._d9_Char = Me.GetSingleCharString(licenseCode, 10)
			Me._d10_Char = Me.GetSingleCharString(licenseCode, 11)
			Me._d11_Char = Me.GetSingleCharString(licenseCode, 12)
			Me._d12_Char = Me.GetSingleCharString(licenseCode, 13)
			Me._d13_Char = Me.GetSingleCharString(licenseCode, 15)
			Me._d14_Char = Me.GetSingleCharString(licenseCode, 16)
			Me._d15_Char = Me.GetSingleCharString(licenseCode, 17)
			Me._d16_Char = Me.GetSingleCharString(licenseCode, 18)
			Me._d17_Char = Me.GetSingleCharString(licenseCode, 20)
			Me._d18_Char = Me.GetSingleCharString(licenseCode, 21)
			Me._d19_Char = Me.GetSingleCharString(licenseCode, 22)
			Me._d20_Char = Me.GetSingleCharString(licenseCode, 23)
		End Sub

	End Class
End Namespace
