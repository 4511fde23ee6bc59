''' <summary>
''' Defines exception types whose text is fixed: each one overrides Message to return a constant
''' string and declares no constructor of its own. A handler therefore tells these failures apart by
''' type, not by message.
''' </summary>
Public Class InvalidPageRangeException : Inherits Exception
  ''' <summary>
  ''' Because the class declares no constructor, it has only the parameterless one, and this
  ''' override replaces the default text that Exception would give.
  ''' </summary>
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "A page value is out of range for the document specified."
    End Get
  End Property
End Class

Public Class InvalidSourceFilePathException : Inherits Exception
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "The source file path is empty or invalid."
    End Get
  End Property
End Class


Public Class InvalidTargetFilePathException : Inherits Exception
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "The target file path is empty or invalid."
    End Get
  End Property
End Class


Public Class InvalidRotationException : Inherits Exception
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "The rotation value is out of range. Values should be between 1 and 360, inclusive."
    End Get
  End Property
End Class


''' <summary>
''' This covers a range string that is empty or malformed, while InvalidPageRangeException covers a
''' page value outside the document.
''' </summary>
Public Class InvalidPageRangeFormatException : Inherits Exception
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "The page range string provided is either empty or an invalid format."
    End Get
  End Property
End Class


Public Class SourceTargetPathConflictException : Inherits Exception
  Public Overrides ReadOnly Property Message() As String
    Get
      Return "The source and target paths cannot be the same."
    End Get
  End Property
End Class
