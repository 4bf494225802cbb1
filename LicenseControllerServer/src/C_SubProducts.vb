''' <summary>
''' Describes one sub-product and tracks its use in two independent records: a running-instance
''' counter changed by AddRef and Release, and a collection of player IDs changed by AddPlayer and
''' ReleasePlayer. Callers must keep the two in step themselves, and Reset clears both.
''' </summary>
Public Class C_SubProducts
    Public clPlayer As Collection
    Private m_SubProductID As Integer
    Private m_SubProductName As String
    Private m_VersionNo As String
    Private m_NoOfInstances As String
    Private m_RefCount As Integer


#Region "Properties"

    Public Property SubProductID() As Integer
        Get
            Return m_SubProductID
        End Get
        Set(ByVal value As Integer)
            m_SubProductID = value
        End Set
    End Property

    Public Property SubProductName() As String
        Get
            Return m_SubProductName
        End Get
        Set(ByVal value As String)
            m_SubProductName = value
        End Set
    End Property

    Public Property VersionNo() As String
        Get
            Return m_VersionNo
        End Get
        Set(ByVal value As String)
            m_VersionNo = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a string, so comparing it with the running count needs a conversion by the caller.
    ''' </summary>
    Public Property NoOfInstance() As String
        Get
            Return m_NoOfInstances
        End Get
        Set(ByVal value As String)
            m_NoOfInstances = value
        End Set
    End Property

#End Region

#Region "Method"

    ''' <summary>
    ''' Returns the new count, e.g. 2 after the second call with no Release in between.
    ''' </summary>
    Public Function AddRef() As Integer
        m_RefCount = m_RefCount + 1
        Return m_RefCount
    End Function

    Public Sub AddPlayer(ByVal PlayerID As Long)
        clPlayer.Add(PlayerID)
    End Sub


    Public ReadOnly Property GetRunningInstances() As Integer
        Get
            Return m_RefCount
        End Get
    End Property

    ''' <summary>
    ''' Never drops below zero: at 0 it leaves 0 and returns 0.
    ''' </summary>
    Public Function Release() As Integer
        If m_RefCount > 0 Then
            m_RefCount = m_RefCount - 1
        End If

        Return m_RefCount
    End Function


    ''' <summary>
    ''' Removes only the first matching ID. Exiting right after Remove matters because the
    ''' collection shrinks while the loop bound stays fixed, so later positions would run past the
    ''' end.
    ''' </summary>
    Public Sub ReleasePlayer(ByVal Id As Long)
        Dim cnt As Integer

        For cnt = 1 To clPlayer.Count
            If clPlayer(cnt) = Id Then
                clPlayer.Remove(cnt)
                Exit For
            End If
        Next
    End Sub

    Public Sub Reset()
        m_RefCount = 0
        clPlayer = New Collection
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        m_RefCount = 0
        clPlayer = New Collection
    End Sub

#End Region


End Class
