''' <summary>
''' Parses one comma-separated entry from the device or object list into a reference, a node
''' classification and a type, which the tree walk reads to choose each node's link and icon.
''' </summary>
Friend Class ObjectInfo

#Region " Class Variables "
    Private ref As FullyQualifiedReference
    Private nodeClass As String
    Private objType As String
#End Region ' Class Variables

#Region " Class Methods "

    Friend Sub New(ByVal rawInfo As String)
        ' Only the first three fields are kept, so "A,folder,B" gives classification "folder" and
        ' type "B"; fewer than three fields throws IndexOutOfRangeException.
        Dim arr() As String = rawInfo.Split(","c)
        ref = New FullyQualifiedReference(arr(0))
        nodeClass = arr(1)
        objType = arr(2)
    End Sub

    Friend Shared Function Parse(ByVal rawInfo As String) As ObjectInfo
        Return New ObjectInfo(rawInfo)
    End Function
#End Region ' Class Methods

#Region " Class Properties "

    Friend ReadOnly Property Reference() As FullyQualifiedReference
        Get
            Return ref
        End Get
    End Property

    Friend ReadOnly Property NodeClassification() As String
        Get
            Return nodeClass
        End Get
    End Property

    Friend ReadOnly Property Type() As String
        Get
            Return objType
        End Get
    End Property

#End Region ' Class Properties

End Class
