''' <summary>
''' A named group of tabs with the window's position, size and state, as kept in tblGroup.
''' </summary>
Public Class SavedGroup
    ''' <summary>
    ''' These Protected fields back the public properties. The strings start as String.Empty, so a
    ''' group built with the parameterless constructor returns "" rather than Nothing.
    ''' </summary>
    Protected mDateSaved As DateTime
    Protected mGroupName As String = String.Empty
    Protected mTop As Double
    Protected mLeft As Double
    Protected mWidth As Double
    Protected mHeight As Double
    ''' <summary>
    ''' The window state is kept as text, not as the WPF WindowState enum.
    ''' </summary>
    Protected mWindowState As String = String.Empty
    Protected mIsHomeGroup As Boolean
    ''' <summary>
    ''' The eight-argument constructor does not set this flag; it starts False and changes only
    ''' through IsSponsoredGroup.
    ''' </summary>
    Protected mIsSponsoredGroup As Boolean

    ''' <summary>
    ''' Leaves the numbers at 0, the date at DateTime.MinValue and the flags False, ready for the
    ''' properties to be filled one by one.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets every field except mIsSponsoredGroup. Passing Nothing as groupName makes ToString
    ''' return Nothing.
    ''' </summary>
    Public Sub New(ByVal dateSaved As DateTime, ByVal groupName As String, ByVal top As Double, ByVal left As Double, ByVal width As Double, ByVal height As Double, ByVal windowState As String, ByVal isHomeGroup As Boolean)
        mDateSaved = dateSaved
        mGroupName = groupName
        mTop = top
        mLeft = left
        mWidth = width
        mHeight = height
        mWindowState = windowState
        mIsHomeGroup = isHomeGroup
    End Sub

    Public Property DateSaved() As DateTime
        Get
            Return mDateSaved
        End Get
        Set(ByVal value As DateTime)
            mDateSaved = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return mGroupName
        End Get
        Set(ByVal value As String)
            mGroupName = value
        End Set
    End Property

    Public Property Top() As Double
        Get
            Return mTop
        End Get
        Set(ByVal value As Double)
            mTop = value
        End Set
    End Property

    Public Property Left() As Double
        Get
            Return mLeft
        End Get
        Set(ByVal value As Double)
            mLeft = value
        End Set
    End Property

    Public Property Width() As Double
        Get
            Return mWidth
        End Get
        Set(ByVal value As Double)
            mWidth = value
        End Set
    End Property

    Public Property Height() As Double
        Get
            Return mHeight
        End Get
        Set(ByVal value As Double)
            mHeight = value
        End Set
    End Property

    Public Property WindowState() As String
        Get
            Return mWindowState
        End Get
        Set(ByVal value As String)
            mWindowState = value
        End Set
    End Property

    Public Property IsHomeGroup() As Boolean
        Get
            Return mIsHomeGroup
        End Get
        Set(ByVal value As Boolean)
            mIsHomeGroup = value
        End Set
    End Property

    Public Property IsSponsoredGroup() As Boolean
        Get
            Return mIsSponsoredGroup
        End Get
        Set(ByVal value As Boolean)
            mIsSponsoredGroup = value
        End Set
    End Property

    ''' <summary>The name shown where a group stands in a list.</summary>
    Public Overrides Function ToString() As String
        ' Only the name is returned, so two groups with the same name show identically.
        Return mGroupName
    End Function
End Class
