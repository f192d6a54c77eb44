Imports System.Collections.Specialized

''' <summary>
''' Wraps the given dictionary (the same object, so writes reach it) and raises CollectionChanged
''' when a value is set through Item.
''' </summary>
Public Class ObservableDictionary(Of TKey, TValue)
    Implements INotifyCollectionChanged

    ''' <summary>
    ''' This is the same dictionary object that was passed in, not a copy. Changes made straight to
    ''' it, or through Dictionary, raise no event.
    ''' </summary>
    Private ReadOnly mobjDictionary As IDictionary(Of TKey, TValue)

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    Public Sub New(ByVal objDictionary As IDictionary(Of TKey, TValue))
        mobjDictionary = objDictionary
    End Sub

    Public ReadOnly Property Dictionary As IDictionary(Of TKey, TValue)
        Get
            Return mobjDictionary
        End Get
    End Property

    Public Function ContainsKey(ByVal objKey As TKey) As Boolean
        Return mobjDictionary.ContainsKey(objKey)
    End Function

    Default Public Property Item(ByVal objKey As TKey) As TValue
        Get
            ' Reads straight from the wrapped dictionary, so a missing key behaves as that
            ' dictionary's own indexer does.
            Return mobjDictionary(objKey)
        End Get
        Set(ByVal value As TValue)
            ' TryGetValue runs before the write so the old value is still there to report, and it
            ' also decides between Replace and Add. Setting key "a" from 1 to 2 raises Replace
            ' with (a, 2) as new and (a, 1) as old; setting a new key raises Add with its pair.
            Dim objOldValue As TValue = Nothing
            Dim blnReplace As Boolean = mobjDictionary.TryGetValue(objKey, objOldValue)
            Dim objNewItem As New KeyValuePair(Of TKey, TValue)(objKey, value)
            mobjDictionary(objKey) = value
            If blnReplace Then
                RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, objNewItem, New KeyValuePair(Of TKey, TValue)(objKey, objOldValue)))
            Else
                RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, objNewItem))
            End If
        End Set
    End Property

End Class
