/*
 * Declares eleven imaging exception types. Each type sets its text by overriding Message with a
 * fixed English string instead of passing one to the base constructor. None declares a
 * constructor, so each has only the parameterless default one and cannot carry a custom message or
 * an inner exception. Callers tell failures apart by catching the specific type.
 */
using System;
using System.Resources;

namespace LandaRen.Core.Imaging.Exceptions
{
    /// <summary>
    /// Raised for a missing source file, as opposed to a bad path string, which
    /// InvalidSourceFilePathException covers.
    /// </summary>
    public class SourceFileNotFoundException : Exception
    {
        public override string Message
        {
            get
            {
                return "Source file not found.";
            }
        }

    }

    public class InvalidSourceFilePathException : Exception
    {
        public override string Message
        {
            get
            {
                return "The source file path is empty or invalid.";
            }
        }

    }
    
    public class InvalidSourceFileTypeException : Exception
    {
        public override string Message
        {
            get
            {
                return "Invalid source file type.";
            }
        }

    }

    public class InvalidTargetFileTypeException : Exception
    {
        public override string Message
        {
            get
            {
                return "Invalid target file type.";
            }
        }

    }
   
    public class TargetFileAccessDeniedException : Exception
    {
        public override string Message
        {
            get
            {
                return "Access denied to target file.";
            }
        }

    }
   
    /// <summary>
    /// Covers a target that already exists; TargetFileAccessDeniedException covers a target that
    /// exists but cannot be written.
    /// </summary>
    public class TargetFileExistsException : Exception
    {
        public override string Message
        {
            get
            {
                return "Target file already exists.";
            }
        }

    }

    public class InvalidTargetFilePathException : Exception
    {
        public override string Message
        {
            get
            {
                return "The target file path is empty or invalid.";
            }
        }

    }

    public class SourceTargetPathConflictException : Exception
    {
        public override string Message
        {
            get
            {
                return "The source and target paths cannot be the same.";
            }
        }

    }

    /// <summary>
    /// Signals a page number outside the document's page count, whereas
    /// InvalidPageRangeFormatException signals a page range string that is empty or cannot be
    /// parsed.
    /// </summary>
    public class InvalidPageRangeException : Exception
    {
        public override string Message
        {
            get
            {
                return "A page value is out of range for the document specified.";
            }
        }

    }

    public class InvalidRotationException : Exception
    {
        public override string Message
        {
            get
            {
                // The accepted range, 1 to 360 inclusive, is hard-coded in this text, so it must
                // be edited whenever the range callers check changes.
                return "The rotation value is out of range. Values should be between 1 and 360, inclusive.";
            }
        }

    }

    public class InvalidPageRangeFormatException : Exception
    {
        public override string Message
        {
            get
            {
                return "The page range string provided is either empty or an invalid format.";
            }
        }
    }
}
