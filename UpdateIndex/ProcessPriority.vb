Module ProcessPriority
	Private Declare Function GetCurrentProcess Lib "kernel32" () As Integer
	Private Declare Function GetCurrentProcessId Lib "kernel32" () As Integer
	Private Declare Function GetCurrentThread Lib "kernel32" () As Integer
	Private Declare Function GetCurrentThreadId Lib "kernel32" () As Integer
	Private Declare Function SetThreadPriority Lib "kernel32" (ByVal hThread As Integer, ByVal nPriority As Integer) As Integer
	Private Declare Function GetThreadPriority Lib "kernel32" (ByVal hThread As Integer) As Integer

	''' <summary>
	''' Values go straight to SetThreadPriority. Only the numbers matter, not the declaration order;
	''' 15 and -15 match THREAD_BASE_PRIORITY_LOWRT and THREAD_BASE_PRIORITY_IDLE.
	''' </summary>
	Enum ThreadPriority
		THREAD_PRIORITY_LOWEST = -2
		THREAD_PRIORITY_BELOW_NORMAL = -1
		THREAD_PRIORITY_NORMAL = 0
		THREAD_PRIORITY_HIGHEST = 2
		THREAD_PRIORITY_ABOVE_NORMAL = 1
		THREAD_PRIORITY_TIME_CRITICAL = 15
		THREAD_PRIORITY_IDLE = -15
	End Enum

	Const THREAD_BASE_PRIORITY_LOWRT = 15 ' value that gets a thread to LowRealtime-1
	Const THREAD_BASE_PRIORITY_MAX = 2 ' maximum thread base priority boost
	Const THREAD_BASE_PRIORITY_MIN = -2 ' minimum thread base priority boost
	Const THREAD_BASE_PRIORITY_IDLE = -15 ' value that gets a thread to idle

	Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As Integer, ByRef lpdwProcessId As Integer) As Integer
	Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessID As Integer) As Integer
	Private Declare Function SetPriorityClass Lib "kernel32" (ByVal hProcess As Integer, ByVal dwPriorityClass As Integer) As Integer
	Private Declare Function GetPriorityClass Lib "kernel32" (ByVal hProcess As Integer) As Integer
	Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

	''' <summary>
	''' Query access is what GetPriorityClass needs; set access is what SetPriorityClass needs.
	''' </summary>
	Const PROCESS_QUERY_INFORMATION As Integer = 1024
	Const PROCESS_SET_INFORMATION As Integer = 512
	Const NORMAL_PRIORITY_CLASS As Integer = &H20S
	Const BELOW_NORMAL_PRIORITY_CLASS As Short = &H4000S
	Const ABOVE_NORMAL_PRIORITY_CLASS As Integer = &H8000
	Const IDLE_PRIORITY_CLASS As Integer = &H40
	Const HIGH_PRIORITY_CLASS As Integer = &H80
	Const REALTIME_PRIORITY_CLASS As Integer = &H100

	''' <summary>
	''' These values equal the Win32 priority class constants above and are passed to
	''' SetPriorityClass unchanged, so they must not be renumbered.
	''' </summary>
	Public Enum ProcessPriorities
		ppIdle = &H40
		ppBelowNormal = &H4000S
		ppAboveNormal = &H8000
		ppNormal = &H20S
		ppHigh = &H80
		ppRealtime = &H100S
	End Enum

	Public Function ProcessPriorityName(ByVal priority As ProcessPriorities) As String
		' Win32 failures come back as return codes, not errors. Only runtime errors reach
		' PROC_ERR, which shows a message and returns the default: Nothing here, 0 in the
		' functions below.
		On Error GoTo PROC_ERR

		Select Case priority
			Case ProcessPriorities.ppIdle
				ProcessPriorityName = "Idle"
			Case ProcessPriorities.ppBelowNormal
				ProcessPriorityName = "Below Normal"
			Case ProcessPriorities.ppNormal
				ProcessPriorityName = "Normal"
			Case ProcessPriorities.ppAboveNormal
				ProcessPriorityName = "Above Normal"
			Case ProcessPriorities.ppHigh
				ProcessPriorityName = "High"
			Case ProcessPriorities.ppRealtime
				ProcessPriorityName = "Realtime"
			Case Else
				' Any other value shows as its number, e.g. 16 gives "Unknown:16".
				ProcessPriorityName = "Unknown:" + CStr(priority)
		End Select
		Exit Function

PROC_ERR:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessPriorityName")
		Exit Function
	End Function

	' ---------------------------------------------------------------------------------------
	' Function	: ProcessPriorityGet
	' 
	' Input		: - ProcessID		- Optional Process ID to return the priority of.
	'				  The defualt is the current process
	'
	'			  - hWnd			- HWND of the top level window of the process to return
	'				  the priority of.  If ProcessID is zero (meaning not passed by
	'				  the calling function), the hWnd is used to retrieve the processid which
	'				  is then used to get the priority
	'			   
	' Returns	: The Windows Process Class Priorities of the ProcessID or hWnd.  If
	'			  either ProcessID or hWnd are 0, the priority returned is the priority
	' 			  of the current process.  
	' ---------------------------------------------------------------------------------------

	Public Function ProcessPriorityGet(Optional ByVal ProcessID As Integer = 0, Optional ByVal hWnd As Integer = 0) As Integer
		Dim hProcess As Integer
		On Error GoTo PROC_ERR

		' if the process id is not passed, then continue processing
		If (ProcessID = 0) Then
			' A nonzero ProcessID always wins. hWnd is consulted only when ProcessID is 0, and if
			' both are 0 the current process is used.
			If (hWnd <> 0) Then
				' ProcessID is passed ByRef and receives the owning process id. The returned
				' thread id is discarded.
				GetWindowThreadProcessId(hWnd, ProcessID)
			Else
				'************************************************************************
				' Return the priority of the current process if both ProcessID and hWnd
				' are 0.
				'************************************************************************
				ProcessID = GetCurrentProcessId()
			End If
		End If

		'***************************************************************************
		' Open the process to return the priority with PROCESS_QUERY_INFORMATION
		' access.
		'
		' After getting the priority of the process, de-reference the Process ID
		' by calling the close handle function.  This keeps (!) statements by system
		' monitoring services from incorrectly identifying the calling process that
		' last called the process' priority
		'***************************************************************************
		hProcess = OpenProcess(PROCESS_QUERY_INFORMATION, 0, ProcessID)

		' set the function return value to the priority returned for the process
		ProcessPriorityGet = GetPriorityClass(hProcess)

		' close the process, allowing the system to release the resources we
		' retrieved in our call to OpenProcess()
		CloseHandle(hProcess)
		Exit Function

PROC_ERR:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessPriorityGet")
		Exit Function

	End Function

	' ---------------------------------------------------------------------------------------
	' Function	: ProcessPrioritySet
	' 
	' Input		: - ProcessID		- Process ID to set the priority to
	'				
	'				  - PriorityValue	- The Windows Process Class Priority value string
	'				   
	' Returns	: The Windows Process Class Priority value of the ProcessID or hWnd.  If
	'			  either ProcessID or hWnd are 0, the priority returned is the priority
	' 			  the current process.  
	' ---------------------------------------------------------------------------------------

	Public Function ProcessPrioritySet(Optional ByVal ProcessID As Integer = 0, Optional ByVal hWnd As Integer = 0, Optional ByVal priority As ProcessPriorities = ProcessPriorities.ppNormal) As Integer
		Dim hProcess As Integer
		On Error GoTo PROC_ERR

		' if the ProcessID is 0, get the process id from the UI
		If (ProcessID = 0) Then
			If (hWnd <> 0) Then
				GetWindowThreadProcessId(hWnd, ProcessID)
			Else
				'************************************************************************
				' Return the priority of the current process if both ProcessID and hWnd
				' are 0.
				'************************************************************************
				ProcessID = GetCurrentProcessId()
			End If
		End If

		'***************************************************************************
		' Open the process to return the priority with PROCESS_SET_INFORMATION
		' access.
		'
		' After setting the priority of the process, close the handle by 
		' reopening the process with PROCESS_QUERY_INFORMATION, and retrieving
		' the priority class of the process.
		'
		' NOTE: It is possible that the call to OpenProcess with PROCESS_SET_INFORMATION
		'       will fail even though it is called by an administrative account.
		'		If this is the case, we then try to set the priority class of the
		'		process thru PROCESS_QUERY_INFORMATION access.
		'***************************************************************************
		hProcess = OpenProcess(PROCESS_SET_INFORMATION Or PROCESS_QUERY_INFORMATION, 0, ProcessID)
		If (hProcess <> 0) Then
			' Only this branch changes the priority. When the combined open fails, the query-only
			' handle below can still read the class, so the call returns the unchanged priority
			' instead of failing outright.
			SetPriorityClass(hProcess, priority)
		Else
			hProcess = OpenProcess(PROCESS_QUERY_INFORMATION, 0, ProcessID)
		End If

		' The result is the class actually in force after the attempt. Callers compare it with the
		' requested value to tell whether the change took effect. It is 0 when both opens failed,
		' because GetPriorityClass fails on a null handle.
		ProcessPrioritySet = GetPriorityClass(hProcess)
		' One close covers whichever handle the branch above opened.
		CloseHandle(hProcess)
		Exit Function

PROC_ERR:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessPrioritySet")
		Exit Function

	End Function

	' ---------------------------------------------------------------------------------------
	' Function	: ProcessThreadPrioritySet
	' 
	' Input		: - new thread priority
	'			
	' Returns	: The current thread's priority value after setting it
	' ---------------------------------------------------------------------------------------
	Public Function ProcessThreadPrioritySet(Optional ByVal priority As ThreadPriority = ThreadPriority.THREAD_PRIORITY_NORMAL) As ThreadPriority
		Dim hThread As Integer
		Dim retval As Integer
		On Error GoTo PROC_ERR

		' This is a pseudo-handle that refers to whichever thread uses it. It needs no
		' CloseHandle, and only the calling thread's priority changes.
		hThread = GetCurrentThread()
		retval = SetThreadPriority(hThread, priority)
		' Success is judged by the value read back, not by retval.
		ProcessThreadPrioritySet = GetThreadPriority(hThread)
		Exit Function

PROC_ERR:
		ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " + Err.Description, MsgBoxResult.Ok, "SentOrganizer.ProcessThreadPrioritySet")
		Exit Function

	End Function

End Module
