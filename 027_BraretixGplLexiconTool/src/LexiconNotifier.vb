''' <summary>
''' Posts a message write to the form's UI thread.
''' </summary>
Public Delegate Sub LexiconNotifier()
