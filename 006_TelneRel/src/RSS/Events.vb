Imports System
Namespace RSS
''' <summary>
''' Handler signature for feed-reader error events, in the usual sender-plus-arguments form.
''' </summary>
Public Delegate Sub RssReaderErrorEventHandler(ByVal sender As Object, ByVal e As RssReaderErrorEventArgs)
End Namespace
