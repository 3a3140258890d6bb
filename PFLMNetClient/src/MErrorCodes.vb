''' <summary>
''' This module contains the error codes.
''' </summary>
Friend Module MErrorCodes

	''' <summary>
	''' Enumerates the different error codes
	''' </summary>
	Public Enum PErrorType
		''' <summary>
		''' Values are implicit, starting at 0, so inserting or reordering members renumbers
		''' every later code.
		''' </summary>
		PERROR_SUCCESS
		PERROR_NO_LICENSE_AVAILABLE
		PERROR_LICENSE_ALREADY_EXISTS
		PERROR_NO_LICENSE_EXISTS
		PERROR_TIMEOUT
		PERROR_COULD_NOT_VALIDATE_SCHEMA
		PERROR_INVALID_MESSAGE
		PERROR_WINDOWS_ERROR
		PERROR_INVALID_SIGNATURE
		PERROR_ALREADY_LISTENING
	End Enum
End Module
