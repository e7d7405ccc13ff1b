''' <summary>
''' Holds a set of replacement options as plain settable properties that satisfy
''' IReplacementOptions. An instance can be created with defaults, or copied one property at a time
''' from any other IReplacementOptions implementation, which gives a concrete snapshot. Later
''' reassignments on the source do not reach the copy.
''' </summary>
Public Class ReplacementOptionsImplementation
    Implements Valvato.Vistable.visTABLEtouch.Infrastructure.IReplacementOptions

    ''' <summary>
    ''' Nothing links AdaptSize to IsAdaptSizeEnabled; each keeps whatever value it is given.
    ''' </summary>
    Public Property AdaptSize As Boolean Implements IReplacementOptions.AdaptSize
    Public Property IsAdaptSizeEnabled As Boolean Implements IReplacementOptions.IsAdaptSizeEnabled
    Public Property IsKeepNameEnabled As Boolean Implements IReplacementOptions.IsKeepNameEnabled
    Public Property IsKeepNameAvailable As Boolean Implements IReplacementOptions.IsKeepNameAvailable
    Public Property KeepName As Boolean Implements IReplacementOptions.KeepName
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, but the copy constructor overwrites it with
    ''' whatever the source returns, including Nothing.
    ''' </summary>
    Public Property NameOfFirstItemInShapeStore As String = "" Implements IReplacementOptions.NameOfFirstItemInShapeStore
    ''' <summary>
    ''' Both counts default to zero and accept any integer, negatives included.
    ''' </summary>
    Public Property ShapeStoreCount As Integer Implements IReplacementOptions.ShapeStoreCount
    Public Property ShapeStoreCountSingleObject As Integer Implements IReplacementOptions.ShapeStoreCountSingleObject

    ''' <summary>
    ''' Like the other option pairs, MergeToOne and this flag are stored independently.
    ''' </summary>
    Public Property IsMergeToOneEnabled As Boolean Implements IReplacementOptions.IsMergeToOneEnabled
    Public Property MergeToOne As Boolean Implements IReplacementOptions.MergeToOne

    ''' <summary>
    ''' This is declared explicitly because declaring the copy constructor removes the implicit
    ''' parameterless one.
    ''' </summary>
    Public Sub New()
    End Sub

    'Cast Upcast
    Public Sub New(options As IReplacementOptions)
        ' Passing Nothing yields an instance with all defaults instead of an exception.
        If options IsNot Nothing Then
            ' The With block evaluates options once and reads each source property exactly once.
            With options
                ' Each property needs its own line here.
                Me.AdaptSize = .AdaptSize
                Me.IsAdaptSizeEnabled = .IsAdaptSizeEnabled
                Me.IsKeepNameAvailable = .IsKeepNameAvailable
                Me.IsKeepNameEnabled = .IsKeepNameEnabled
                Me.IsMergeToOneEnabled = .IsMergeToOneEnabled
                Me.KeepName = .KeepName
                Me.MergeToOne = .MergeToOne
                Me.NameOfFirstItemInShapeStore = .NameOfFirstItemInShapeStore
                Me.ShapeStoreCount = .ShapeStoreCount
                Me.ShapeStoreCountSingleObject = .ShapeStoreCountSingleObject
            End With
        End If
    End Sub

End Class
