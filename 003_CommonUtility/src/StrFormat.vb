' Holds five shared StringFormat objects for GDI+ text drawing, each a fixed pair of horizontal
' and vertical alignments. The module's Sub New builds all of them once, before the first property
' is read. The read-only properties hand back those same instances, so a caller that changes one
' alters text layout for every other user.
Imports System.Drawing
Imports Drawing2D = System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Imaging


Public Module StrFormat
	Public ReadOnly Property VCenteredHNear As StringFormat
		Get
			Return _VCenteredHNear
		End Get
	End Property
	Private _VCenteredHNear As StringFormat
	Public ReadOnly Property BothCentered As StringFormat
		Get
			Return _BothCentered
		End Get
	End Property
	Private _BothCentered As StringFormat
	Public ReadOnly Property VCentered As StringFormat
		Get
			Return _VCentered
		End Get
	End Property
	Private _VCentered As StringFormat
	Public ReadOnly Property HCentered As StringFormat
		Get
			Return _HCentered
		End Get
	End Property
	Private _HCentered As StringFormat
	Public ReadOnly Property VCenteredHFar As StringFormat
		Get
			Return _VCenteredHFar
		End Get
	End Property
	Private _VCenteredHFar As StringFormat


	''' <summary>
	''' Every format gets NoWrap and NoClip, so text stays on one line and may draw past its layout
	''' rectangle.
	''' </summary>
	Sub New()
		_VCenteredHNear = New StringFormat((StringFormatFlags.NoWrap Or StringFormatFlags.NoClip))
		_BothCentered = New StringFormat((StringFormatFlags.NoWrap Or StringFormatFlags.NoClip))
		_VCentered = New StringFormat((StringFormatFlags.NoWrap Or StringFormatFlags.NoClip))
		_HCentered = New StringFormat((StringFormatFlags.NoWrap Or StringFormatFlags.NoClip))
		_VCenteredHFar = New StringFormat((StringFormatFlags.NoWrap Or StringFormatFlags.NoClip))
		_VCenteredHNear.Alignment = Drawing.StringAlignment.Near
		_VCenteredHNear.LineAlignment = Drawing.StringAlignment.Center

		_BothCentered.Alignment = Drawing.StringAlignment.Center
		_BothCentered.LineAlignment = Drawing.StringAlignment.Center

		' Alignment is left unset, so horizontal placement keeps the StringFormat default of Near;
		' HCentered likewise keeps the default Near line alignment.
		_VCentered.LineAlignment = Drawing.StringAlignment.Center

		_HCentered.Alignment = Drawing.StringAlignment.Center

		_VCenteredHFar.Alignment = Drawing.StringAlignment.Far
		_VCenteredHFar.LineAlignment = Drawing.StringAlignment.Center
	End Sub

End Module
