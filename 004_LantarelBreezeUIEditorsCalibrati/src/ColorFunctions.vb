' Derives related shades from a color by moving each RGB channel part of the way toward black,
' white or mid-gray, or by collapsing it to a weighted gray, always keeping the original alpha.
Option Strict On
Option Explicit On
Option Infer On

Public Module ColorFunctions

	Public Function RGBToGray(ByVal originalColor As Color) As Color
		' The weights add up to 1.0, so the result stays within 0..255; pure red (255,0,0) gives
		' CInt(76.245) = 76.
		Dim value As Integer = CInt(0.299 * originalColor.R + 0.587 * originalColor.G + 0.114 * originalColor.B)
		Return Color.FromArgb(originalColor.A, value, value, value)
	End Function

	Public Function GetDarkerColor(ByVal originalColor As Color, ByVal percentDarker As Double) As Color
		Dim r As Integer = originalColor.R
		Dim g As Integer = originalColor.G
		Dim b As Integer = originalColor.B

		percentDarker = percentDarker / 100.0

		' Linear step toward 0: r = 200 at 25 percent gives 200 + (-200 * 0.25) = 150; percent
		' must stay within 0..100 or channels leave 0..255 and Color.FromArgb throws.
		Dim rNew As Integer = CInt(r + (0 - r) * percentDarker)
		Dim gNew As Integer = CInt(g + (0 - g) * percentDarker)
		Dim bNew As Integer = CInt(b + (0 - b) * percentDarker)

		Return Color.FromArgb(originalColor.A, rNew, gNew, bNew)
	End Function

	Public Function GetLighterColor(ByVal originalColor As Color, ByVal percentLighter As Double) As Color
		Dim r As Integer = originalColor.R
		Dim g As Integer = originalColor.G
		Dim b As Integer = originalColor.B

		percentLighter = percentLighter / 100.0
		' Same step toward 255: r = 100 at 40 percent gives 100 + 155 * 0.4 = 162.
		Dim rNew As Integer = CInt(r + (255 - r) * percentLighter)
		Dim gNew As Integer = CInt(g + (255 - g) * percentLighter)
		Dim bNew As Integer = CInt(b + (255 - b) * percentLighter)

		Return Color.FromArgb(originalColor.A, rNew, gNew, bNew)
	End Function

	Public Function GetGrayerColor(ByVal originalColor As Color, ByVal percentGrayer As Double) As Color
		'Starting at that gray point isn't exactly what the percentages work on, but it's close enough.
		Dim r As Integer = originalColor.R
		Dim g As Integer = originalColor.G
		Dim b As Integer = originalColor.B

		percentGrayer = percentGrayer / 100.0

		' Only the offset is rounded, with banker's rounding, so at 100 percent r = 0 becomes 128
		' but r = 255 becomes 127.
		r = r + CInt((127.5 - r) * percentGrayer)
		g = g + CInt((127.5 - g) * percentGrayer)
		b = b + CInt((127.5 - b) * percentGrayer)

		Return Color.FromArgb(originalColor.A, r, g, b)
	End Function

End Module
