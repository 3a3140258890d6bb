''' <summary>
''' Holds one shared error log, created when the module is first used.
''' </summary>
Module Globals
	Public g_ErrorLog As New CErrorLog()
	
End Module
