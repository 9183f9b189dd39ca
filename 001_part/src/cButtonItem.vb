' Holds one button's settings as plain get/set properties that store values unchanged, with no
' validation or change events; the constructor sets defaults so a new item starts with IconIndex
' -1 and Enabled True.
Option Strict Off
Option Explicit On

Friend Class cButtonItem
	'--- public variables ---
	Private m_sCaption As String
	''' <summary>
	''' Starts at -1 rather than the Integer default of 0.
	''' </summary>
	Private m_lIconIndex As Integer
	Private m_sTip As String
	''' <summary>
	''' Starts True, not the Boolean default False, so a new item is enabled until a caller clears
	''' it.
	''' </summary>
	Private m_bEnabled As Boolean
	'--- internal variables ---
	Private m_sKey As String

	Private m_sTranslationId As String

	''' <summary>
	''' Short, so DisableID accepts only -32768 to 32767; larger Integer values overflow on
	''' assignment.
	''' </summary>
	Private m_iDisableID As Short
	Private m_bCheckButton As Boolean

	Public Property Caption() As String
		Get
			Return m_sCaption
		End Get
		Set(ByVal value As String)
			m_sCaption = value
		End Set
	End Property

	Public Property IconIndex() As Integer
		Get
			Return m_lIconIndex
		End Get
		Set(ByVal value As Integer)
			m_lIconIndex = value
		End Set
	End Property

	Public Property Tip() As String
		Get
			Return m_sTip
		End Get
		Set(ByVal value As String)
			m_sTip = value
		End Set
	End Property

	Public Property Enabled() As Boolean
		Get
			Return m_bEnabled
		End Get
		Set(ByVal value As Boolean)
			m_bEnabled = value
		End Set
	End Property

	Public Property Key() As String
		Get
			Return m_sKey
		End Get
		Set(ByVal value As String)
			m_sKey = value
		End Set
	End Property

	Public Property TranslationId() As String
		Get
			Return m_sTranslationId
		End Get
		Set(ByVal value As String)
			m_sTranslationId = value
		End Set
	End Property

	Public Property CheckButton() As Boolean
		Get
			Return m_bCheckButton
		End Get
		Set(ByVal value As Boolean)
			m_bCheckButton = value
		End Set
	End Property

	Public Property DisableID() As Short
		Get
			Return m_iDisableID
		End Get
		Set(ByVal value As Short)
			m_iDisableID = value
		End Set
	End Property

    ''' <summary>
    ''' Called only from New; fields it leaves alone keep their defaults: Nothing for strings, False
    ''' for CheckButton, 0 for DisableID.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        m_lIconIndex = -1
        m_bEnabled = True
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
