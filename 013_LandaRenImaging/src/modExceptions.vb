Imports System

''' <summary>The source file could not be found.</summary>
Public Class SourceFileNotFoundException : Inherits System.Exception
    ''' <summary>
    ''' Message is overridden and no constructor takes text, so callers always see this fixed
    ''' string.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Source file not found."
        End Get
    End Property
End Class

''' <summary>The source file is not the expected file type.</summary>
Public Class InvalidSourceFileTypeException : Inherits System.Exception
    ''' <summary>
    ''' Raised by a check on the end of the file name, not on the file content.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Invalid source file type."
        End Get
    End Property
End Class
''' <summary>The target file is not the expected file type.</summary>
Public Class InvalidTargetFileTypeException : Inherits System.Exception
    ''' <summary>
    ''' Raised by the same name-ending check, applied to the target path.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Invalid target file type."
        End Get
    End Property
End Class

''' <summary>The target file could not be accessed.</summary>
Public Class TargetFileAccessDeniedException : Inherits System.Exception
    ''' <summary>
    ''' Raised when an existing target cannot be deleted, whatever the underlying cause.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Access denied to target file."
        End Get
    End Property
End Class


''' <summary>The target file already exists.</summary>
Public Class TargetFileExistsException : Inherits System.Exception
    ''' <summary>
    ''' Raised only when ReplaceTarget is False and the target already exists.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return "Target file already exists."
        End Get
    End Property
End Class
