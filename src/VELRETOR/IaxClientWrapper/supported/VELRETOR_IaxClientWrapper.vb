' Wraps a native IAX client library, reached through iaxc_function_calls, for use from .NET code.
' initialize builds a table of call slots and creates a hidden window whose window procedure is
' replaced by handler, then gives the library that window and a random message id so events arrive
' as window messages. handler passes each event block to processEvent, which reads the event type,
' copies the block into the matching structure, updates shared state and raises IAXClientEvent,
' after which handler frees the native event. The call methods lock a slot or the whole table and
' test status bits before calling the library. Strings and structures passed to the library are
' copied to unmanaged memory and stay referenced in fields, reglist, ptrlist or a ring buffer
' until they are replaced or freed.
Imports System.Runtime.InteropServices
Imports System.Drawing

Namespace VELRETOR.IaxClientWrapper.supported

''' <summary>
''' Nearly all state is Shared, so every instance sees one call table, one event window and one
''' registration list. The window procedure delegate is bound to the instance whose initialize first
''' captured the window, so IAXClientEvent is raised only on that instance.
''' </summary>
<ComVisible(False)> _
Public Class VELRETOR_IaxClientWrapper

#Region "Structures"
    'The folowing structures are combined into a collection that is used to pass events to the the applications through the events
    Public Structure iaxc_ev_call_state
        ''' <summary>
        ''' Every event structure begins with nextEvent and eventtype, two 4-byte integers, so the
        ''' type always sits at byte offset 4 of a native event block; processEvent reads it there
        ''' before it knows which structure to use.
        ''' </summary>
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim callno As Integer
        Dim state As Integer
        Dim format As Integer
        ''' <summary>
        ''' ByValTStr marshals the string as an inline buffer of IAXC_EVENT_BUFSIZ characters; on
        ''' reading, the text ends at the first null or at the buffer's end.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim remote As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim remote_name As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim local As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim local_context As String
    End Structure
    ''' <summary>
    ''' processEvent copies input and output into CurrentInputLevel and CurrentOutputLevel, which
    ''' the get level methods return.
    ''' </summary>
    Public Structure iaxc_ev_levels
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim input As Single
        Dim output As Single
    End Structure
    Public Structure iaxc_ev_text
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim type As Integer
        Dim callno As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim text As String
    End Structure
    Public Structure iaxc_ev_netstats
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim callno As Integer
        Dim rtt As Integer
        ''' <summary>
        ''' Both iaxc_netstat values are embedded by value, so after callno and rtt the block holds
        ''' seven integers for the local side followed by seven for the remote side.
        ''' </summary>
        Dim local As iaxc_netstat
        Dim remote As iaxc_netstat
    End Structure
    Public Structure iaxc_netstat
        Dim jitter As Integer
        Dim losspct As Integer
        Dim losscnt As Integer
        Dim packets As Integer
        Dim delay As Integer
        Dim dropped As Integer
        Dim ooo As Integer
    End Structure
    Public Structure iaxc_ev_url
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim callno As Integer
        Dim urltype As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=IAXC_EVENT_BUFSIZ)> _
        Dim url As String
    End Structure
    Public Structure iaxc_ev_video
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim callno As Integer
        Dim format As Integer
        Dim width As Integer
        Dim height As Integer
        ''' <summary>
        ''' Only the address is kept, in callInfo.videoUnsafeAddrPtr; the frame bytes are not copied
        ''' into managed memory.
        ''' </summary>
        Dim datapointer As IntPtr
    End Structure
    Public Structure iaxc_ev_registration
        Friend nextEvent As Integer
        Friend eventtype As Integer
        Dim id As Integer
        Dim reply As Integer
        Dim msgcount As Integer
    End Structure

    Public Structure iaxc_audio_device
        ''' <summary>
        ''' The device name is held as an address in an Integer, not as a string, so the structure
        ''' keeps its native layout.
        ''' </summary>
        Dim devnameptrint As Integer    'string
        Dim caps As UInt32
        Dim devid As Integer
    End Structure
    ''' <summary>
    ''' playSound copies this structure into unmanaged memory and passes that copy's address;
    ''' dataAddr and addrOfNextSound are addresses held as Integer.
    ''' </summary>
    Public Structure iaxc_sound
        Dim dataAddr As Integer     'pointer
        Dim length As Integer
        Dim malloced As Integer
        Dim channel As Integer
        Dim repeat As Integer
        Dim position As Integer
        Dim id As Integer
        Dim addrOfNextSound As Integer
    End Structure
#End Region

#Region "Enums"
    ''' <summary>
    ''' Bit flags, so set_formats can take combinations: ULAW Or GSM gives 4 Or 2 = 6. Audio formats
    ''' use bits below IAXC_FORMAT_MAX_AUDIO (bit 15) and video formats use bits 16 and up.
    ''' </summary>
    Public Enum MediaFormats
        'audio
        IAXC_FORMAT_g723_1 = (1 << 0)
        IAXC_FORMAT_GSM = (1 << 1)
        IAXC_FORMAT_ULAW = (1 << 2)
        IAXC_FORMAT_ALAW = (1 << 3)
        IAXC_FORMAT_G726 = (1 << 4)
        IAXC_FORMAT_ADPCM = (1 << 5)
        IAXC_FORMAT_SLINEAR = (1 << 6)
        IAXC_FORMAT_LPC10 = (1 << 7)
        IAXC_FORMAT_G729A = (1 << 8)
        IAXC_FORMAT_SPEEX = (1 << 9)
        IAXC_FORMAT_ILBC = (1 << 10)

        IAXC_FORMAT_MAX_AUDIO = (1 << 15)
        'video
        IAXC_FORMAT_JPEG = (1 << 16)
        IAXC_FORMAT_PNG = (1 << 17)
        IAXC_FORMAT_H261 = (1 << 18)
        IAXC_FORMAT_H263 = (1 << 19)
        IAXC_FORMAT_H263_PLUS = (1 << 20)
        IAXC_FORMAT_MPEG4 = (1 << 21)
        IAXC_FORMAT_H264 = (1 << 23)
        IAXC_FORMAT_THEORA = (1 << 24)
    End Enum
    ''' <summary>
    ''' Bit flags that can be combined, for example INPUT Or INPUT_DEFAULT gives 1 Or 8 = 9.
    ''' </summary>
    Public Enum AudioDeviceTypes
        IAXC_AD_INPUT = (1 << 0)
        IAXC_AD_OUTPUT = (1 << 1)
        IAXC_AD_RING = (1 << 2)
        IAXC_AD_INPUT_DEFAULT = (1 << 3)
        IAXC_AD_OUTPUT_DEFAULT = (1 << 4)
        IAXC_AD_RING_DEFAULT = (1 << 5)
    End Enum
    ''' <summary>
    ''' These values are matched against the integer at offset 4 of an event block. Any other value
    ''' falls through processEvent's Select with no state change and no raised event, but handler
    ''' still frees the block.
    ''' </summary>
    Public Enum EventTypes
        IAXC_EVENT_TEXT = 1
        IAXC_EVENT_LEVELS = 2
        IAXC_EVENT_STATE = 3
        IAXC_EVENT_NETSTAT = 4
        IAXC_EVENT_URL = 5
        IAXC_EVENT_VIDEO = 6
        IAXC_EVENT_REGISTRATION = 7
    End Enum

    ''' <summary>
    ''' Passed unchanged as the first argument of iaxc_initialize.
    ''' </summary>
    Public Enum AudioTypes
        AUDIO_INTERNAL_PA = 1
        AUDIO_INTERNAL_FILE_UNSUPPORTED = 2
        AUDIO_INTERNAL_ALSA_UNSUPPORTED = 3
        AUDIO_INTERNAL_PA_PRESETMIXER = 4
        AUDIO_EXTERNAL_UNSUPPORTED = 99
    End Enum

    Public Enum TextEventTypes
        IAXC_TEXT_TYPE_STATUS = 1   ' call status message
        IAXC_TEXT_TYPE_NOTICE = 2
        IAXC_TEXT_TYPE_ERROR = 3      ' error message
        IAXC_TEXT_TYPE_FATALERROR = 4 ' hangup msg
        IAXC_TEXT_TYPE_IAX = 5
    End Enum

    Public Enum UrlReplyTypes
        IAXC_URL_URL = 1      ' standard URL
        IAXC_URL_LDCOMPLETE = 2
        IAXC_URL_LINKURL = 3    ' render with weblink
        IAXC_URL_LINKREJECT = 4 ' render reject link
        IAXC_URL_UNLINK = 5   ' stop rendering link
    End Enum

    ''' <summary>
    ''' processEvent stores these reply codes in regUserInfo.lastReply for the registration whose id
    ''' matches.
    ''' </summary>
    Public Enum RegistrationReplyTypes
        IAXC_REGISTRATION_REPLY_ACK = 18
        IAXC_REGISTRATION_REPLY_REJ = 30
        IAXC_REGISTRATION_REPLY_TIMEOUT = 6
    End Enum

    ''' <summary>
    ''' Combinable flags for set_filters; DENOISE Or ECHO gives 1 Or 4 = 5.
    ''' </summary>
    Public Enum FilterTypes
        IAXC_FILTER_DENOISE = (1 << 0)
        IAXC_FILTER_AGC = (1 << 1)
        IAXC_FILTER_ECHO = (1 << 2)
        IAXC_FILTER_AAGC = (1 << 3)
        IAXC_FILTER_CN = (1 << 4)
    End Enum
    ''' <summary>
    ''' Bit flags: answerCall and rejectCall test RINGING, and dropCall tests ACTIVE. FREE is 0 and
    ''' cannot be tested with And, so processEvent compares the state with = instead. A state of
    ''' ACTIVE Or SELECTED = 2 Or 32 = 34 passes dropCall's test.
    ''' </summary>
    Public Enum CallStates
        IAXC_CALL_STATE_FREE = 0
        IAXC_CALL_STATE_ACTIVE = (1 << 1)   '/*!< The call is active and connected to someone */
        IAXC_CALL_STATE_OUTGOING = (1 << 2) '/*!< (deprecated) This is an outgoing call, at least so far */
        IAXC_CALL_STATE_RINGING = (1 << 3)  '/*!< The other end is ringing */
        IAXC_CALL_STATE_COMPLETE = (1 << 4) ' /*!<  The call is is complete, but hasn't been answered */
        IAXC_CALL_STATE_SELECTED = (1 << 5)  '/*!< This is the current call */
        IAXC_CALL_STATE_BUSY = (1 << 6) ' /*!< The other end returned busy */
        IAXC_CALL_STATE_TRANSFER = (1 << 7) ' /*!< We are in the process of transfering (not yet used) */
    End Enum
#End Region

#Region "Classes"
    ''' <summary>
    ''' eventType holds the event type as a boxed Integer, and iaxcEvent holds a boxed copy of the
    ''' marshalled structure; handlers choose the structure type to cast to from eventType.
    ''' </summary>
    <ComVisible(False)> _
    Public Class VelretorIaxcEventArgsClass
        Inherits EventArgs
        Public eventType As Object
        Public iaxcEvent As Object
        Sub New(ByVal e As Object, ByVal o As Object)
            MyBase.new()
            eventType = e
            iaxcEvent = o
        End Sub
    End Class
    ''' <summary>
    ''' One instance per call slot, created by initialize; the event overloads of processEvent
    ''' update these fields while holding the lock on the calls array.
    ''' </summary>
    <ComVisible(False)> _
    Public Class callInfo
        Public textQueue As New Queue
        ''' <summary>
        ''' CoTaskMem ANSI copy of number; setnumber frees the previous copy before it makes a new
        ''' one.
        ''' </summary>
        Public numberptr As IntPtr = IntPtr.Zero
        Public number As String
        Public callno As Integer
        Public callstatus As CallStates
        Public mediaformat As MediaFormats
        Public remote As String
        Public remoteName As String
        Public local As String
        Public localContext As String
        Public videoFormat As Integer
        Public videoWidth As Integer
        Public videoHeight As Integer
        ''' <summary>
        ''' New IntPtr() is zero, which is also the value processEvent puts back when a call becomes
        ''' free.
        ''' </summary>
        Public videoUnsafeAddrPtr As IntPtr = New IntPtr()
        Public netstat_rtt As Integer
        Public LocalNetstats As iaxc_netstat
        Public RemoteNetstats As iaxc_netstat
        Public url As String
        Public urlType As UrlReplyTypes

        ''' <summary>
        ''' The ANSI copy stays referenced in numberptr so placeCall can pass its address to
        ''' iaxc_call. The copy of the slot's previous number is freed first.
        ''' </summary>
        Public Sub setnumber(ByVal n As String)
            number = n
            If Not (numberptr = IntPtr.Zero) Then Marshal.FreeCoTaskMem(numberptr)
            numberptr = Marshal.StringToCoTaskMemAnsi(number)
        End Sub
    End Class

    ''' <summary>
    ''' Holds ANSI copies of the credentials passed to iaxc_register. register stores the same
    ''' object in reglist under both "username::hostaddr" and the registration id, so reply events
    ''' can find it by id.
    ''' </summary>
    Private Class regUserInfo
        Public usernameptr As IntPtr
        Public passwordptr As IntPtr
        Public serveraddrptr As IntPtr
        Public regid As Integer = 0
        Public lastReply As Integer = 0

        Sub New(ByRef username As String, ByRef password As String, ByRef serveraddr As String)
            MyBase.new()
            usernameptr = Marshal.StringToCoTaskMemAnsi(username)
            passwordptr = Marshal.StringToCoTaskMemAnsi(password)
            serveraddrptr = Marshal.StringToCoTaskMemAnsi(serveraddr)
        End Sub

        ''' <summary>
        ''' ZeroFreeCoTaskMemAnsi clears each buffer before releasing it, and each field is reset to
        ''' Zero afterwards, so a second call frees nothing.
        ''' </summary>
        Sub unAlloc()
            Try
                If Not (usernameptr = IntPtr.Zero) Then Marshal.ZeroFreeCoTaskMemAnsi(usernameptr)
                If Not (passwordptr = IntPtr.Zero) Then Marshal.ZeroFreeCoTaskMemAnsi(passwordptr)
                If Not (serveraddrptr = IntPtr.Zero) Then Marshal.ZeroFreeCoTaskMemAnsi(serveraddrptr)

                usernameptr = IntPtr.Zero
                passwordptr = IntPtr.Zero
                serveraddrptr = IntPtr.Zero

            Catch ex As Exception

            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Pairs an object with an unmanaged copy of it. Whoever drops the holder must free objectptr
    ''' with FreeHGlobal, as sendText and stopSound do.
    ''' </summary>
    Private Class pointerholder
        Public objectptr As IntPtr = IntPtr.Zero
        Public obj As Object
        Sub New(ByRef o As Object)
            MyBase.New()
            If TypeOf o Is String Then
                ' A string is copied as ANSI text; SizeOf and StructureToPtr take only structures.
                objectptr = Marshal.StringToHGlobalAnsi(o)
            Else
                ' For a boxed iaxc_sound, SizeOf is eight 4-byte integers, which is 32 bytes.
                objectptr = Marshal.AllocHGlobal(Marshal.SizeOf(o))
                Marshal.StructureToPtr(o, objectptr, True)
            End If
            obj = o
        End Sub
    End Class
#End Region

#Region "Declarations"
    Public Event IAXClientEvent(ByVal sender As Object, ByVal evt As VelretorIaxcEventArgsClass)

    ''' <summary>
    ''' Used both as the inline string size in the event structures and as the buffer size in
    ''' getIaxcVersion.
    ''' </summary>
    Friend Const IAXC_EVENT_BUFSIZ As Integer = 256

    Shared CurrentInputLevel As Single
    Shared CurrentOutputLevel As Single
    ''' <summary>
    ''' delegateHandle keeps the window procedure delegate reachable while native code holds its
    ''' address.
    ''' </summary>
    Shared delegateHandle As GCHandle
    Shared originalHandle As GCHandle
    ''' <summary>
    ''' The caller id copies stay referenced here until the next setCallerId replaces them.
    ''' </summary>
    Shared calleridname As IntPtr = IntPtr.Zero
    Shared calleridnumber As IntPtr = IntPtr.Zero
    Shared clientInitialized As Boolean = False
    Shared eventHandleCaptured As Boolean = False
    Shared nwin As System.Windows.Forms.NativeWindow
    ''' <summary>
    ''' The window procedure that SetWindowLong returned; handler forwards every message that is not
    ''' an event to it.
    ''' </summary>
    Shared prevprocptr As Integer
    ''' <summary>
    ''' Holds the event window's handle, which is passed to iaxc_set_event_callpost.
    ''' </summary>
    Shared newprocptr As Integer
    ''' <summary>
    ''' The window message id chosen in captureEventHandle; handler treats only this message as a
    ''' library event.
    ''' </summary>
    Shared myeventid As Integer
    Shared thisdelegate As WinAPIcalls.SubClassProcDelegate
    ''' <summary>
    ''' Indexed by the library's call number; built by initialize with MaxConcurrentCalls entries.
    ''' </summary>
    Shared calls() As callInfo
    ''' <summary>
    ''' Keys are "username::hostaddr" and the registration id as a string, and both keys lead to the
    ''' same regUserInfo.
    ''' </summary>
    Shared reglist As Hashtable = New Hashtable
    ''' <summary>
    ''' Maps "soundid:" plus the id that iaxc_play_sound returned to the holder of that sound's
    ''' unmanaged copy.
    ''' </summary>
    Shared ptrlist As Hashtable = New Hashtable
    Friend maxtextqueuesize As Integer = 30
#End Region

#Region "public methods"
    ''' <summary>
    ''' An out-of-range number returns a new callInfo that is not stored in calls, so changes made
    ''' to it are not seen anywhere else.
    ''' </summary>
    Public Function getCallInfo(ByVal callNo As Integer) As callInfo
        If callNo <= UBound(calls) And callNo >= LBound(calls) Then
            Return calls(callNo)
        Else
            Return New callInfo
        End If
    End Function

    Public Function getCurrentInputLevel() As Single
        Return CurrentInputLevel
    End Function
    Public Function getCurrentOutputLevel() As Single
        Return CurrentOutputLevel
    End Function
    ''' <summary>
    ''' The library writes the version text into a 256-byte unmanaged buffer, which is read as ANSI
    ''' up to its first null and then freed. Exit Function returns the value already assigned, and
    ''' any exception returns "".
    ''' </summary>
    Public Function getIaxcVersion() As String
        Try
            Dim ptr As IntPtr
            ptr = Marshal.AllocHGlobal(IAXC_EVENT_BUFSIZ)
            iaxc_function_calls.iaxc_version(ptr.ToInt32)
            getIaxcVersion = Marshal.PtrToStringAnsi(ptr)
            Marshal.FreeHGlobal(ptr)
            Exit Function
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Both previous copies are cleared and freed before the new ANSI copies are made and passed to
    ''' the library.
    ''' </summary>
    Public Sub setCallerId(ByVal name As String, ByVal number As String)
        Try
            If Not (calleridname = IntPtr.Zero) Then Marshal.ZeroFreeCoTaskMemAnsi(calleridname)
            If Not (calleridnumber = IntPtr.Zero) Then Marshal.ZeroFreeCoTaskMemAnsi(calleridnumber)

            calleridname = Marshal.StringToCoTaskMemAnsi(name)
            calleridnumber = Marshal.StringToCoTaskMemAnsi(number)
            iaxc_function_calls.iaxc_set_callerid(calleridname.ToInt32, calleridnumber.ToInt32)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub set_filters(ByVal filters As FilterTypes)
        Try
            iaxc_function_calls.iaxc_set_filters(filters)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub set_preferred_source_udp_port(ByVal udpPort As Integer)
        Try
            iaxc_function_calls.iaxc_set_preferred_source_udp_port(udpPort)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub set_speex_settings(ByVal decodeEnhance As Integer, ByVal quality As Single, ByVal bitrate As Integer, ByVal vbr As Integer, ByVal abr As Integer, ByVal complexity As Integer)
        Try
            iaxc_function_calls.iaxc_set_speex_settings(decodeEnhance, quality, bitrate, vbr, abr, complexity)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub set_formats(ByVal preferred As Integer, ByVal allows As Integer)
        Try
            iaxc_function_calls.iaxc_set_formats(preferred, allows)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub sendDTMF(ByVal digit As Char)
        Try

            iaxc_function_calls.iaxc_send_dtmf(digit)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The ring keeps the most recent holders referenced. It has 51 slots, and the slot after the
    ''' one just written is always cleared and its holder freed, so at most 50 are held. For
    ''' example, writing slot 50 wraps spot to 0 and empties slot 0.
    ''' </summary>
    Public Sub sendText(ByVal text As String)
        ' Static in an instance method, so the ring and its position persist between calls and are
        ' kept per instance.
        Static RingBuff(50) As Object
        Static spot As Integer
        Dim ptr As pointerholder
        Try
            ptr = New pointerholder(text)
            RingBuff(spot) = ptr
            spot += 1
            If spot > UBound(RingBuff) Then
                spot = 0
            End If
            If Not RingBuff(spot) Is Nothing Then Marshal.FreeHGlobal(CType(RingBuff(spot), pointerholder).objectptr)
            RingBuff(spot) = Nothing
            ' The new holder stays in the ring and is freed only when spot comes back round to its
            ' slot, 50 writes later.
            iaxc_function_calls.iaxc_send_text(ptr.objectptr.ToInt32)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the held copy of the sound definition out of the list, tells the library to stop it,
    ''' then frees the copy. On an exception the function returns 0, the Integer default.
    ''' </summary>
    Public Function stopSound(ByVal soundid As Integer) As Integer
        Try
            ' Hashtable.Item returns Nothing for a missing key, so for an unknown id the library
            ' is still told to stop and nothing is freed.
            Dim held As pointerholder = ptrlist.Item("soundid:" & soundid.ToString)
            If ptrlist.ContainsKey("soundid:" & soundid.ToString) Then
                ptrlist.Remove("soundid:" & soundid.ToString)
            End If
            Dim m As Integer = iaxc_function_calls.iaxc_stop_sound(soundid)
            If Not held Is Nothing Then Marshal.FreeHGlobal(held.objectptr)
            Return m
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Boxing soundDef lets pointerholder marshal it. If the returned id is already a key in
    ''' ptrlist, Add throws, the exception is caught, the function returns 0 and the holder is not
    ''' stored.
    ''' </summary>
    Public Function playSound(ByVal soundDef As iaxc_sound, Optional ByVal useRingOutputDevice As Boolean = False) As Integer
        Try
            Dim m As Integer

            Dim o As Object = soundDef
            Dim ptr As pointerholder = New pointerholder(o)
            If useRingOutputDevice Then
                ' The second argument is 1 to play on the ring device and 0 otherwise.
                m = iaxc_function_calls.iaxc_play_sound(ptr.objectptr.ToInt32, 1)
            Else
                m = iaxc_function_calls.iaxc_play_sound(ptr.objectptr.ToInt32, 0)
            End If


            ptrlist.Add("soundid:" & m.ToString, ptr)
            Return m
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Holds the slot's lock while selecting. An out-of-range number or an exception returns 0, the
    ''' Integer default.
    ''' </summary>
    Public Function selectCall(ByVal number As Integer) As Integer
        If number <= UBound(calls) And number >= LBound(calls) Then
            Try
                Threading.Monitor.Enter(calls(number))
                Return iaxc_function_calls.iaxc_select_call(number)
            Catch ex As Exception

            Finally
                Threading.Monitor.Exit(calls(number))
            End Try
        End If
    End Function
    ''' <summary>
    ''' Only a call whose RINGING bit is set is rejected. Exit Sub inside the Try still runs
    ''' Finally, so the lock is released.
    ''' </summary>
    Public Sub rejectCall(ByVal number As Integer)
        If number <= UBound(calls) And number >= LBound(calls) Then
            Try
                Threading.Monitor.Enter(calls(number))
                Dim m As Integer = calls(number).callstatus

                If (m And CallStates.IAXC_CALL_STATE_RINGING) <= 0 Then Exit Sub
                'end call
                iaxc_function_calls.iaxc_reject_call_number(number)

            Catch ex As Exception

            Finally
                Threading.Monitor.Exit(calls(number))
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The hang-up call acts on the selected call, so the slot is selected first and hung up only
    ''' if selection returns a non-negative result. Calls without the ACTIVE bit are left alone.
    ''' </summary>
    Public Sub dropCall(ByVal number As Integer)
        If number <= UBound(calls) And number >= LBound(calls) Then
            Try
                Threading.Monitor.Enter(calls(number))
                Dim m As Integer = calls(number).callstatus
                If (m And CallStates.IAXC_CALL_STATE_ACTIVE) <= 0 Then Exit Sub
                'end call
                m = iaxc_function_calls.iaxc_select_call(number)
                If (m >= 0) Then
                    iaxc_function_calls.iaxc_dump_call()
                End If

            Catch ex As Exception

            Finally
                Threading.Monitor.Exit(calls(number))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Answers only when the RINGING bit is set; the Finally releases the lock on every path.
    ''' </summary>
    Public Sub answerCall(ByVal number As Integer)

        If number <= UBound(calls) And number >= LBound(calls) Then
            Try
                Threading.Monitor.Enter(calls(number))
                Dim m As Integer = calls(number).callstatus
                If (m And CallStates.IAXC_CALL_STATE_RINGING) <= 0 Then Exit Sub
                iaxc_function_calls.iaxc_answer_call(number)
            Catch ex As Exception

            Finally
                Threading.Monitor.Exit(calls(number))
            End Try
        End If
    End Sub

    Public Function placeCall(ByVal number As String) As Integer
        ' Locks the whole table, which the event handlers also lock, so a state event cannot
        ' update a slot while its number is being set.
        Threading.Monitor.Enter(calls)
        Dim free_call As Integer
        Dim hr As Integer = 0
        Try
            free_call = iaxc_function_calls.iaxc_first_free_call
            ' Returns -1 when no call is free, the free call cannot be selected or the call
            ' fails. Otherwise returns the index into calls.
            If free_call < 0 Then Return -1
            hr = iaxc_function_calls.iaxc_select_call(free_call)
            If hr < 0 Then Return -1
            calls(free_call).setnumber(number)
            iaxc_function_calls.iaxc_call(calls(free_call).numberptr.ToInt32)
            ' Selects the slot again after dialing; the result is not checked.
            hr = iaxc_function_calls.iaxc_select_call(free_call)
            Return free_call
        Catch ex As Exception
            Return -1
        Finally
            Threading.Monitor.Exit(calls)
        End Try
    End Function

    ''' <summary>
    ''' Runs its setup only once. For MaxConcurrentCalls = 4 it builds slots 0 to 3. The native
    ''' calls return nonzero on failure, and If i treats any nonzero value as True, so any failure
    ''' returns False and leaves clientInitialized False, which lets a later call rebuild the table
    ''' and retry.
    ''' </summary>
    Public Function initialize(ByVal connectiontype As VELRETOR_IaxClientWrapper.AudioTypes, ByVal MaxConcurrentCalls As Integer) As Boolean
        Dim s As String = "This application was created using the VELRETOR IaxClientWrapper library.  The library was" & vbCrLf & _
                          "created by Jane Roe of Sample Software Group and may be used and" & vbCrLf & _
                          "distributed subject to the following requirements: " & vbCrLf & vbCrLf & _
                          "1.  No money can be charged for any product of service which derives from this library. " & vbCrLf & vbCrLf & _
                          "2.  This message may not be removed, and must be displayed each time the library is used." & vbCrLf & vbCrLf & _
                          "3.  No attempt to reverse engineer or distribute any part of this library may be made." & vbCrLf & vbCrLf & _
                          "4.  The library is used at your own risk." & vbCrLf & vbCrLf & vbCrLf & _
                          "If you would like to use this library in any other way, contact jroe@samplesoftware.example" & vbCrLf & vbCrLf & vbCrLf & _
                          "This library has been tested with build 566 of the IaxClientLibrary 'iaxclient.dll'.  Visit " & vbCrLf & _
                          "http://sourceforge.net/projects/iaxclient to find and build the latest version."
        Try
            Dim i As Integer
            If clientInitialized = False Then
                Dim t As callInfo() = New callInfo(MaxConcurrentCalls - 1) {}
                For i = 0 To UBound(t)
                    t(i) = New callInfo
                Next
                calls = t
                If captureEventHandle() Then
                    i = iaxc_function_calls.iaxc_initialize(connectiontype, MaxConcurrentCalls)
                    If i Then Return False
                    ' Needs the window handle and message id that captureEventHandle has just set,
                    ' so it must run after that call succeeds.
                    i = iaxc_function_calls.iaxc_set_event_callpost(newprocptr, myeventid)
                    If i Then Return False
                    i = iaxc_function_calls.iaxc_start_processing_thread()
                    ' i still holds the result of iaxc_start_processing_thread when it is tested
                    ' on the next line.
                    iaxc_function_calls.iaxc_process_calls()
                    If i Then Return False
                    clientInitialized = True
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            ' After an exception, returns whether setup had already finished.
            Return clientInitialized
        End Try
    End Function

    ''' <summary>
    ''' Makes no library call; it returns True for any positive id and False otherwise.
    ''' </summary>
    Public Function unregister(ByVal regid As Integer) As Boolean
        Try
            If regid <= 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' An entry for the same username and host is reused together with its existing ANSI copies;
    ''' otherwise a new one is made. The returned id also becomes a key for the same object so
    ''' registration replies can update it. Any exception returns -1.
    ''' </summary>
    Public Function register(ByVal username As String, ByVal password As String, ByVal hostaddr As String) As Integer
        Dim regid As Integer
        Dim r As regUserInfo = Nothing
        Try

            Dim s As String = username & "::" & hostaddr

            If reglist.ContainsKey(s) Then
                r = CType(reglist.Item(s), regUserInfo)
                unregister(r.regid)
            End If

            If r Is Nothing Then
                r = New regUserInfo(username, password, hostaddr)
                reglist.Add(s, r)
            End If

            regid = iaxc_function_calls.iaxc_register(r.usernameptr.ToInt32, r.passwordptr.ToInt32, r.serveraddrptr.ToInt32)
            r.regid = regid

            ' Hashtable.Add throws on a duplicate key, so an existing entry for this id is removed
            ' first.
            If reglist.ContainsKey(r.regid.ToString) Then reglist.Remove(r.regid.ToString)
            reglist.Add(r.regid.ToString, r)

            Return regid

        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region

#Region "private and helper functions"

    ''' <summary>
    ''' Builds the hidden receiver only once and reports whether it exists; an exception leaves
    ''' eventHandleCaptured False.
    ''' </summary>
    Private Function captureEventHandle() As Boolean
        Try
            If eventHandleCaptured = False Then

                Dim cp As New System.Windows.Forms.CreateParams
                cp.Caption = "VELRETOR Internal Event Window"
                cp.Style = (cp.Style And Not &H10000000) 'WS_VISIBLE
                nwin = New System.Windows.Forms.NativeWindow
                nwin.CreateHandle(cp)
                Randomize()
                ' Rnd returns a value in [0, 1) and CInt rounds, so the id falls between 60000 and
                ' 70000; for example, Rnd = 0.25 gives 62500.
                myeventid = CInt(Rnd() * 10000) + 60000
                thisdelegate = AddressOf handler
                originalHandle = GCHandle.Alloc(nwin.Handle, GCHandleType.Pinned)
                newprocptr = nwin.Handle.ToInt32
                delegateHandle = GCHandle.Alloc(thisdelegate)
                prevprocptr = WinAPIcalls.SetWindowLong(newprocptr, -4, thisdelegate) 'GWL_WNDPROC
                eventHandleCaptured = True
            End If
        Catch ex As Exception
            eventHandleCaptured = False
        End Try
        Return eventHandleCaptured
    End Function
    ''' <summary>
    ''' Event messages are processed and then freed with iaxc_free_event, which is safe because
    ''' processEvent has already copied everything it keeps; the handler returns 1. All other
    ''' messages go to the previous window procedure.
    ''' </summary>
    Private Function handler(ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        If msg = myeventid Then
            processEvent(lParam)
            iaxc_function_calls.iaxc_free_event(lParam)
            Return 1
        Else
            Return WinAPIcalls.callwindowproc(prevprocptr, hwnd, msg, wParam, lParam)
        End If
    End Function

    ''' <summary>
    ''' Each case copies the native block into its structure, passes it to the overload for that
    ''' structure type to update shared state, then raises IAXClientEvent with the copy. The
    ''' Function has no return type, so it returns a boxed 0.
    ''' </summary>
    Private Function processEvent(ByVal srcPtr As Integer)
        Dim s As IntPtr = New IntPtr(srcPtr)
        Dim eventtype As Integer = Marshal.ReadInt32(s, 4)
        Dim evt As VelretorIaxcEventArgsClass
        Select Case eventtype
            Case EventTypes.IAXC_EVENT_TEXT
                Dim textevt As iaxc_ev_text = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_text)), iaxc_ev_text)
                evt = New VelretorIaxcEventArgsClass(eventtype, textevt)
                processEvent(textevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_LEVELS
                Dim levelevt As iaxc_ev_levels = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_levels)), iaxc_ev_levels)
                evt = New VelretorIaxcEventArgsClass(eventtype, levelevt)
                processEvent(levelevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_STATE
                Dim stateevt As iaxc_ev_call_state = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_call_state)), iaxc_ev_call_state)
                evt = New VelretorIaxcEventArgsClass(eventtype, stateevt)
                processEvent(stateevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_NETSTAT
                Dim netstatevt As iaxc_ev_netstats = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_netstats)), iaxc_ev_netstats)
                evt = New VelretorIaxcEventArgsClass(eventtype, netstatevt)
                processEvent(netstatevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_URL
                Dim urlevt As iaxc_ev_url = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_url)), iaxc_ev_url)
                evt = New VelretorIaxcEventArgsClass(eventtype, urlevt)
                processEvent(urlevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_VIDEO
                Dim videoevt As iaxc_ev_video = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_video)), iaxc_ev_video)
                evt = New VelretorIaxcEventArgsClass(eventtype, videoevt)
                processEvent(videoevt)
                RaiseEvent IAXClientEvent(Me, evt)
            Case EventTypes.IAXC_EVENT_REGISTRATION
                Dim registrationevt As iaxc_ev_registration = CType(Marshal.PtrToStructure(s, GetType(iaxc_ev_registration)), iaxc_ev_registration)
                evt = New VelretorIaxcEventArgsClass(eventtype, registrationevt)
                processEvent(registrationevt)
                RaiseEvent IAXClientEvent(Me, evt)
        End Select
        Return 0
    End Function

    Private Sub processEvent(ByVal evt As iaxc_ev_text)
        If evt.callno >= 0 And evt.callno <= My.Settings.maxOpenCalls Then

        End If
    End Sub
    ''' <summary>
    ''' Stores the levels only when they differ from the current ones.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_levels)
        If CurrentInputLevel = evt.input And CurrentOutputLevel = evt.output Then Exit Sub
        CurrentInputLevel = evt.input
        CurrentOutputLevel = evt.output
    End Sub
    ''' <summary>
    ''' Finds the registration by its id key and records the reply code in lastReply.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_registration)
        If reglist.ContainsKey(evt.id.ToString) Then
            Dim r As regUserInfo = CType(reglist.Item(evt.id.ToString), regUserInfo)
            If r Is Nothing Then Exit Sub
            r.lastReply = evt.reply
        End If
    End Sub

    ''' <summary>
    ''' Copies all call fields into the slot under the table lock. When the state is FREE, the
    ''' video, URL and network statistics are cleared as well, so the next call in that slot starts
    ''' empty; s is a structure, so each field receives its own zeroed copy.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_call_state)

        Threading.Monitor.Enter(calls)
        calls(evt.callno).callstatus = evt.state
        calls(evt.callno).mediaformat = evt.format
        calls(evt.callno).remote = evt.remote
        calls(evt.callno).remoteName = evt.remote_name
        calls(evt.callno).local = evt.local
        calls(evt.callno).localContext = evt.local_context

        Dim s As New iaxc_netstat
        If evt.state = CallStates.IAXC_CALL_STATE_FREE Then
            calls(evt.callno).videoFormat = 0
            calls(evt.callno).videoHeight = 0
            calls(evt.callno).videoWidth = 0
            calls(evt.callno).videoUnsafeAddrPtr = New IntPtr
            calls(evt.callno).url = ""
            calls(evt.callno).urlType = 0
            calls(evt.callno).RemoteNetstats = s
            calls(evt.callno).LocalNetstats = s
            calls(evt.callno).netstat_rtt = 0
        End If
        Threading.Monitor.Exit(calls)
    End Sub
    ''' <summary>
    ''' Stores the frame's format, size and address on the slot, under the same lock the call
    ''' methods use.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_video)

        Threading.Monitor.Enter(calls)
        calls(evt.callno).videoFormat = evt.format
        calls(evt.callno).videoHeight = evt.height
        calls(evt.callno).videoWidth = evt.width
        calls(evt.callno).videoUnsafeAddrPtr = evt.datapointer
        Threading.Monitor.Exit(calls)

    End Sub
    ''' <summary>
    ''' Replaces the slot's round-trip time and both statistics blocks with the latest values.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_netstats)

        Threading.Monitor.Enter(calls)
        calls(evt.callno).netstat_rtt = evt.rtt
        calls(evt.callno).LocalNetstats = evt.local
        calls(evt.callno).RemoteNetstats = evt.remote
        Threading.Monitor.Exit(calls)
    End Sub
    ''' <summary>
    ''' Stores the latest URL and its reply type on the slot, under the table lock.
    ''' </summary>
    Private Sub processEvent(ByVal evt As iaxc_ev_url)
        Threading.Monitor.Enter(calls)
        calls(evt.callno).url = evt.url
        calls(evt.callno).urlType = evt.urltype
        Threading.Monitor.Exit(calls)
    End Sub


#End Region

End Class

End Namespace
