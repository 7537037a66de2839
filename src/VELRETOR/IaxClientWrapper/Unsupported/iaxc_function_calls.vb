' Declares the native entry points of iaxclient.dll so that managed code can call them directly,
' with no wrapping or checking of its own. Each Declare binds a VB name to the export of the same
' name. Pointer arguments such as strings, structures, callbacks and output buffers are passed as
' plain Int32 addresses, so callers must place that data in unmanaged or pinned memory and keep it
' alive for the length of the call. Results come back as raw Int32 or Double values for the caller
' to interpret.
Namespace VELRETOR.IaxClientWrapper.Unsupported
	Module iaxc_function_calls
		Public Declare Sub iaxc_answer_call Lib "iaxclient.dll" (ByVal callno As Int32)
		''' <summary>
		''' All five arguments are addresses rather than values, so the caller allocates the device
		''' list pointer, the count and the three index slots in unmanaged memory before the call
		''' and reads them back afterwards.
		''' </summary>
		Public Declare Function iaxc_audio_devices_get Lib "iaxclient.dll" (ByVal devlistptrInt As Int32, ByVal ndevsptrInt As Int32, ByVal InputptrInt As Int32, ByVal OutputptrInt As Int32, ByVal ringptrInt As Int32) As Int32
		Public Declare Sub iaxc_audio_devices_set Lib "iaxclient.dll" (ByVal input As Int32, ByVal output As Int32, ByVal ring As Int32)
		Public Declare Sub iaxc_blind_transfer_call Lib "iaxclient.dll" (ByVal callNo As Int32, ByVal number As Int32)
		Public Declare Sub iaxc_call Lib "iaxclient.dll" (ByVal callto As Int32)
		Public Declare Sub iaxc_dump_all_calls Lib "iaxclient.dll" ()
		Public Declare Sub iaxc_dump_call Lib "iaxclient.dll" ()
		Public Declare Function iaxc_first_free_call Lib "iaxclient.dll" () As Int32
		Public Declare Sub iaxc_free_event Lib "iaxclient.dll" (ByVal eventHandle As Int32)
		Public Declare Function iaxc_get_event_levels Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Int32
		Public Declare Function iaxc_get_event_state Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Int32
		Public Declare Function iaxc_get_event_text Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Int32
		Public Declare Function iaxc_get_filters Lib "iaxclient.dll" () As Int32
		''' <summary>
		''' The callno argument picks the call, and the other three arguments are addresses of
		''' caller-owned buffers for the round-trip time and the local and remote statistics.
		''' </summary>
		Public Declare Function iaxc_get_netstats Lib "iaxclient.dll" (ByVal callno As Int32, ByVal addrOfRTT As Int32, ByVal netStatAddrLocal As Int32, ByVal netStatAddrRemote As Int32) As Int32
		Public Declare Function iaxc_initialize Lib "iaxclient.dll" (ByVal audtype As Int32, ByVal ncalls As Int32) As Int32
		Public Declare Function iaxc_input_level_get Lib "iaxclient.dll" () As Double
		Public Declare Function iaxc_input_level_set Lib "iaxclient.dll" (ByVal level As Double) As Int32
		Public Declare Sub iaxc_keep_default_input_line Lib "iaxclient.dll" (ByVal OneEqualsTrue As Int32)
		Public Declare Function iaxc_mic_boost_get Lib "iaxclient.dll" () As Int32
		Public Declare Function iaxc_mic_boost_set Lib "iaxclient.dll" (ByVal level As Int32) As Int32
		Public Declare Sub iaxc_millisleep Lib "iaxclient.dll" (ByVal milliseconds As Int64)
		Public Declare Function iaxc_output_level_get Lib "iaxclient.dll" () As Double
		Public Declare Function iaxc_output_level_set Lib "iaxclient.dll" (ByVal level As Double) As Int32
		Public Declare Function iaxc_play_sound Lib "iaxclient.dll" (ByVal soundStructAddr As Int32, ByVal outdevice As Int32) As Int32
		Public Declare Sub iaxc_process_calls Lib "iaxclient.dll" ()
		Public Declare Function iaxc_quelch Lib "iaxclient.dll" (ByVal callno As Int32) As Int32
		''' <summary>
		''' The user, pass and host arguments are addresses of unmanaged strings, not managed String
		''' values. Each one must be marshalled first, for example with Marshal.StringToHGlobalAnsi,
		''' and freed by the caller afterwards.
		''' </summary>
		Public Declare Function iaxc_register Lib "iaxclient.dll" (ByVal user As Int32, ByVal pass As Int32, ByVal host As Int32) As Int32
		Public Declare Sub iaxc_reject_call Lib "iaxclient.dll" ()
		Public Declare Sub iaxc_reject_call_number Lib "iaxclient.dll" (ByVal callno As Int32)
		Public Declare Function iaxc_select_call Lib "iaxclient.dll" (ByVal callno As Int32) As Int32
		Public Declare Function iaxc_selected_call Lib "iaxclient.dll" () As Int32
		''' <summary>
		''' Because Declare marshals as Ansi by default, the Char digit is sent as a single-byte
		''' character rather than as a UTF-16 unit.
		''' </summary>
		Public Declare Sub iaxc_send_dtmf Lib "iaxclient.dll" (ByVal digit As Char)
		Public Declare Sub iaxc_send_text Lib "iaxclient.dll" (ByVal textAddr As Int32)
		Public Declare Function iaxc_send_url Lib "iaxclient.dll" (ByVal urlAddr As Int32, ByVal link As Int32) As Int32
		Public Declare Sub iaxc_set_audio_output Lib "iaxclient.dll" (ByVal output As Int32)
		Public Declare Sub iaxc_set_callerid Lib "iaxclient.dll" (ByVal nameAddr As Int32, ByVal numberAddr As Int32)
		''' <summary>
		''' The callback address must stay valid for as long as native code may call it. If it comes
		''' from Marshal.GetFunctionPointerForDelegate, the delegate itself has to stay referenced
		''' so the garbage collector does not reclaim it.
		''' </summary>
		Public Declare Sub iaxc_set_event_callback Lib "iaxclient.dll" (ByVal callBackDelegateAddr As Int32)
		Public Declare Function iaxc_set_event_callpost Lib "iaxclient.dll" (ByVal hwnd As Int32, ByVal id As Int32) As Int32
		Public Declare Function iaxc_set_files Lib "iaxclient.dll" (ByVal inputFileAddr As Int32, ByVal outputFileAddr As Int32) As Int32
		Public Declare Sub iaxc_set_filters Lib "iaxclient.dll" (ByVal filters As Int32)
		Public Declare Sub iaxc_set_formats Lib "iaxclient.dll" (ByVal preferred As Int32, ByVal allows As Int32)
		Public Declare Sub iaxc_set_min_outgoing_framesize Lib "iaxclient.dll" (ByVal samples As Int32)
		''' <summary>
		''' The same lifetime rule applies to both networking delegate addresses.
		''' </summary>
		Public Declare Sub iaxc_set_networking Lib "iaxclient.dll" (ByVal sendToFunctionDelegateAddr As Int32, ByVal recvFromFunctionDelegateAddr As Int32)
		Public Declare Sub iaxc_set_preferred_source_udp_port Lib "iaxclient.dll" (ByVal udpPort As Int32)
		Public Declare Sub iaxc_set_silence_threshold Lib "iaxclient.dll" (ByVal val As Double)
		''' <summary>
		''' The quality argument is the only Single here and is passed as a 32-bit float, while the
		''' other settings travel as Int32 values.
		''' </summary>
		Public Declare Sub iaxc_set_speex_settings Lib "iaxclient.dll" (ByVal decodeEnhance As Int32, ByVal quality As Single, _
			ByVal bitrate As Int32, ByVal vbr As Int32, ByVal abr As Int32, ByVal complexity As Int32)
		Public Declare Sub iaxc_shutdown Lib "iaxclient.dll" ()
		Public Declare Function iaxc_start_processing_thread Lib "iaxclient.dll" () As Int32
		Public Declare Function iaxc_stop_processing_thread Lib "iaxclient.dll" () As Int32
		Public Declare Function iaxc_stop_sound Lib "iaxclient.dll" (ByVal id As Int32) As Int32
		Public Declare Function iaxc_unquelch Lib "iaxclient.dll" (ByVal callno As Int32) As Int32
		Public Declare Function iaxc_unregister Lib "iaxclient.dll" (ByVal id As Int32) As Int32
		''' <summary>
		''' The version text is exchanged through an address, so the caller supplies unmanaged
		''' memory and reads the string from it.
		''' </summary>
		Public Declare Function iaxc_version Lib "iaxclient.dll" (ByVal versionStringAddr As Int32) As Int32

	End Module
End Namespace
