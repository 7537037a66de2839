Namespace VELRETOR.IaxClientWrapper.supported

    Module iaxc_function_calls

        ''' <summary>
        '''
        ''' Answer the call if it is incoming. If iaxc_selected_call is a valid call
        ''' number, it answers the selected call. If iaxc_selected_call is not valid,
        ''' it answers any incoming call. 
        ''' 
        ''' When a call is answered, it becomes the current selected call. This causes
        ''' the following events:
        ''' 
        ''' 1. Any outgoing call that is in progress is hung up
        ''' 
        ''' 2. Any other calls which are on hold are "quelched", i.e., put on hold (you can
        ''' still hear them, they can't hear you). All other calls which are active are
        ''' unquelched (i.e., you can hear them, and they can hear you.)
        ''' 
        ''' 3. Incoming audio is routed to the speaker and microphone.
        ''' 
        ''' </summary>
        ''' <param name="callno">call number</param>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_answer_call Lib "iaxclient.dll" (ByVal callno As Int32)

        ''' <summary>
        ''' Reports back only through memory. All five arguments are addresses passed by value, so
        ''' the caller must allocate the five targets, keep them in place for the duration of the
        ''' call and read them afterwards. A plain Int32 variable handed in here would be taken as
        ''' an address, not filled in. The input, output and ring values written here are the ones
        ''' iaxc_audio_devices_set requires, so any later set call should use values read back from
        ''' this call rather than numbers chosen by hand.
        ''' </summary>
        Friend Declare Function iaxc_audio_devices_get Lib "iaxclient.dll" (ByVal devlistptrInt As Int32, ByVal ndevsptrInt As Int32, ByVal InputptrInt As Int32, ByVal OutputptrInt As Int32, ByVal ringptrInt As Int32) As Integer

        ''' <summary>
        ''' Set audio devices 
        ''' </summary>
        ''' <param name="input">Select input device. Must be one of the constants
        '''                      returned by iaxc_audio_devices_get <remarks>1</remarks></param>
        ''' <param name="output">Selects output device. Must be one of the constants
        '''                      returned by iaxc_audio_devices_get <remarks>1</remarks></param>
        ''' <param name="ring">Selects ring device. Must be one of the constants
        '''                      returned by iaxc_audio_devices_get <remarks>1</remarks></param>
        Friend Declare Sub iaxc_audio_devices_set Lib "iaxclient.dll" (ByVal input As Int32, ByVal output As Int32, ByVal ring As Int32)

        '***************************************************************
        ' This seemed to be missing from API Declarations for what ever reason.

        Friend Declare Sub iaxc_blind_transfer_call Lib "iaxclient.dll" (ByVal callNo As Int32, ByVal number As Int32)

        ''' <summary>
        ''' Initiate a call. iaxc_selected_call MUST be a valid free call
        ''' number before calling this.
        ''' </summary>
        ''' <param name="callto"> URL of other side (e.g., iax:///echo) </param>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_call Lib "iaxclient.dll" (ByVal callto As Int32)

        ''' <summary>
        ''' Dump current state of ALL calls, to stdout.  Consider this for debugging
        ''' purposes only.
        ''' </summary>
        Friend Declare Sub iaxc_dump_all_calls Lib "iaxclient.dll" ()

        ''' <summary>
        ''' Dump current state of the current call, to stdout.  Consider this
        ''' for debugging purposes only.
        ''' </summary>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_dump_call Lib "iaxclient.dll" ()

        ''' <summary>
        ''' Returns the first call that is in a state of "IAXC_CALL_STATE_FREE" (i.e., is not
        ''' currently being used.
        ''' </summary>
        ''' <returns>call number (or -1 if there are no free calls) </returns>
        ''' <remarks>1</remarks>
        Friend Declare Function iaxc_first_free_call Lib "iaxclient.dll" () As Integer

        ''' <summary>
        ''' frees memory for an iaxc_event.
        ''' </summary>
        ''' <param name="eventHandle"> function will operate on the event here </param>
        ''' <remarks>7</remarks>
        Friend Declare Sub iaxc_free_event Lib "iaxclient.dll" (ByVal eventHandle As Int32)

        ''' <summary>
        ''' Get levels (between 0 and 1) of an IAXC_EVENT_LEVELS event.
        ''' </summary>
        ''' <param name="evtAddr">An IAXC_EVENT_LEVELS struct. </param>
        ''' <returns>Two doubles in pointers: input and output levels.</returns>
        Friend Declare Function iaxc_get_event_levels Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Integer

        ''' <summary>
        ''' get the state from an IAXC_EVENT_STATE event.
        ''' </summary>
        ''' <param name="evtAddr">event structure with an IAXC_EVENT_STATE event.
        ''' 
        '''                  returns: call state.
        ''' 
        '''                  see: iaxc_event</param>
        Friend Declare Function iaxc_get_event_state Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Integer

        ''' <summary>
        ''' set the text pointer to a string contained in an Information event, 
        ''' or in a debug event. the string may be an empty string, but never null.
        ''' </summary>
        ''' <param name="evtAddr">event structure with an IAXC_EVENT_INFO or 
        ''' IAXC_EVENT_DEBUG event</param>
        ''' <returns>pointer to null-terminated string; string should be
        '''                   assumed to be read-only, transitory, and not thread-safe.
        '''                   
        '''                   see: iaxc_event </returns>
        Friend Declare Function iaxc_get_event_text Lib "iaxclient.dll" (ByVal evtAddr As Int32) As Integer

        ''' <summary>
        ''' Retrieve currently enabled filtering modes
        ''' </summary>
        ''' <returns>the currently enabled filtering modes (a bit mask of the IAXC_FILTER_ flags)</returns>
        ''' <remarks>*new to 2005*</remarks>
        Friend Declare Function iaxc_get_filters Lib "iaxclient.dll" () As Int32

        ''' <summary>
        ''' retrieve RTT, local and remote stats
        ''' </summary>
        ''' <param name="callno">The call for which we want stats</param>
        ''' <param name="addrOfRTT">an integer pointer to where the getstats function will store round trip time. the time is in milliseconds</param>
        ''' <param name="netStatAddrLocal">an integer pointer to where the getstats function will return local stats</param>
        ''' <param name="netStatAddrRemote">an integer pointer to where the getstats function will return remote stats</param>
        ''' <returns>-1 if there is not netstat avaialable for the call specified by callno </returns>
        ''' <remarks>*new to 2005*</remarks>
        Friend Declare Function iaxc_get_netstats Lib "iaxclient.dll" (ByVal callno As Int32, ByVal addrOfRTT As Int32, ByVal netStatAddrLocal As Int32, ByVal netStatAddrRemote As Int32) As Int32

        ''' <summary>
        ''' initialize the iaxclient library
        ''' </summary>
        ''' <param name="audtype">audio device type as returned by iaxc_audio_devices_get.on Linux, one of the constants  "OSS", "ALSA", or "ESD". Value on Mac is ignored. </param>
        ''' <param name="ncalls">the number of lines to make available, to set the maximum number of simultaneous calls back to iax_initialize..</param>
        ''' <returns>0 on success, -1 on failure.</returns>
        ''' 
        Friend Declare Function iaxc_initialize Lib "iaxclient.dll" (ByVal audtype As Int32, ByVal ncalls As Int32) As Integer

        ''' <summary>
        ''' get input level
        ''' </summary>
        ''' <returns> level between 0 and 1, or equivalent negative amount </returns>
        Friend Declare Function iaxc_input_level_get Lib "iaxclient.dll" () As Double

        ''' <summary>
        ''' set input level of the recording utility. 
        ''' </summary>
        ''' <param name="level">take care with this... it may seem like you want it loud, 
        '''                but that may be clipping!  We recommend that you start at about 
        '''                .75 or so.
        '''                
        ''' Returns: 0 on success, -1 on failure.</param>
        ''' <returns> 0 on success, -1 on failure.</returns>
        Friend Declare Function iaxc_input_level_set Lib "iaxclient.dll" (ByVal level As Double) As Integer

        ''' <summary>
        ''' If you call select a ringing incoming call, the current input line is
        ''' reset to the default line, because this is probably what the end-user wants.
        '''
        ''' If you are doing unusual things with "primary" and "selected" outgoing calls,
        ''' and want to NOT change the input line when a call is answered, set the
        ''' "OneEqualsTrue" to TRUE.
        ''' 
        ''' Remarks: This function is likely going to be removed before we go into
        ''' Public Beta be-cause it is an esoteric synchronous call. 
        ''' </summary>
        Friend Declare Sub iaxc_keep_default_input_line Lib "iaxclient.dll" (ByVal OneEqualsTrue As Int32)

        ''' <summary>UNSUPPORTED: get mic boost 0 = no boost, non-zero = boost</summary>
        Friend Declare Function iaxc_mic_boost_get Lib "iaxclient.dll" () As Int32

        ''' <summary>UNSUPPORTED: set mic boost 0 = no boost, non-zero = boost</summary>
        ''' <param name="level">Take care with this. It may cause sound problems.</param>
        Friend Declare Function iaxc_mic_boost_set Lib "iaxclient.dll" (ByVal level As Int32) As Int32

        ''' <summary>
        ''' Sleep functionality.
        ''' </summary>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_millisleep Lib "iaxclient.dll" (ByVal milliseconds As Int64)

        ''' <summary>
        ''' get output level
        ''' </summary>
        ''' <returns>level between 0 and 1, or equivalent negative amount </returns>
        Friend Declare Function iaxc_output_level_get Lib "iaxclient.dll" () As Double

        ''' <summary>
        ''' set output level of the recording utility.
        ''' </summary>
        ''' <param name="level">take care with this... it may seem like you want it loud, 
        '''                but that may be clipping!  We recommend that you start at about 
        '''                .75 or so. </param>
        ''' <returns> 0 on success, -1 on failure. </returns>
        Friend Declare Function iaxc_output_level_set Lib "iaxclient.dll" (ByVal level As Double) As Integer

        ''' <summary>
        ''' Play an audio file
        ''' </summary>
        ''' <param name="soundStructAddr">
        ''' iaxc_sound* - pointer to a sound structure to play
        ''' </param>
        ''' <param name="outdevice">
        ''' allows you to specify a special "output device" for this file, using the
        ''' other API function which uses constants. For instance, if you want to play the file on your ring device, use IAXC_AD_RING as this
        ''' parameter. Ring files can play across all three output devices...the
        ''' speaker+mic, the headphone device (the first output), or the ringer
        ''' device (the 2nd output device).
        ''' 
        ''' If you just want to play on the "audio" device, simply set this parameter
        ''' to -1.
        ''' </param>
        ''' <returns> the id of the sound started on success,
        '''         -1 on failure. </returns>
        Friend Declare Function iaxc_play_sound Lib "iaxclient.dll" (ByVal soundStructAddr As Int32, ByVal outdevice As Int32) As Integer

        ''' <summary>
        ''' This function causes any pending callbacks as a result of iaxc events to
        ''' be generated.  if your application is not using iaxc_start_processing, and
        ''' it is supplying iaxc_callback_function (and not iaxc_callback_post or
        ''' iaxc_callback_message), you must call this periodically.  A good time
        ''' to call this is whenever you would be able to painlessly call the
        ''' iaxc_callback_function, such as after you have finished other processing.
        ''' </summary>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_process_calls Lib "iaxclient.dll" ()

        ''' <summary>
        ''' Stop sending and receiving audio on this call (i.e., put the call on
        ''' "mute","hold", or in the "background").
        ''' </summary>
        ''' <param name="callno"> non-negative call-number, or -1 for "all non-zero call numbers"</param>
        ''' <returns> 0 on success, -1 on failure.</returns>
        ''' <remarks>Warning, if you're using iaxc_start_processing_thread() then you need to protect against events coming in while you are processing this function.  Easier, just to use the message callback instead.  If you do this it cannot return values, obviously.  If you need to get a return value then you will need to add some events to the program and not just return values from API functions.</remarks>
        Friend Declare Function iaxc_quelch Lib "iaxclient.dll" (ByVal callno As Int32) As Integer

        ''' <summary>
        ''' Register with a host.
        ''' </summary>
        ''' <param name="user">pointer to user name</param>
        ''' <param name="pass">pointer to password</param>
        ''' <param name="host">pointer to host</param>
        ''' <returns>registration id, used by iaxc_unregister</returns>
        Friend Declare Function iaxc_register Lib "iaxclient.dll" (ByVal user As Int32, ByVal pass As Int32, ByVal host As Int32) As Integer

        ''' <summary>
        ''' Reject the call if it is incoming.
        ''' </summary>
        Friend Declare Sub iaxc_reject_call Lib "iaxclient.dll" ()

        ''' <summary>
        ''' Reject the call if it is incoming.
        ''' </summary>
        ''' <param name="callno">the number of the call.</param>
        Friend Declare Sub iaxc_reject_call_number Lib "iaxclient.dll" (ByVal callno As Int32)

        ''' <summary>
        ''' Select a call.
        ''' </summary>
        ''' <param name="callno"> the number of the call. </param>
        ''' <returns> 0 on success, -1 on failure. </returns>
        Friend Declare Function iaxc_select_call Lib "iaxclient.dll" (ByVal callno As Int32) As Integer

        ''' <summary>
        ''' returns the selected call.
        ''' </summary>
        ''' <returns> selected call number, or IAXC_CALL_NUM_INVALID (-1) </returns>
        Friend Declare Function iaxc_selected_call Lib "iaxclient.dll" () As Integer

        ''' <summary>
        ''' Send DTMF tones out.
        ''' </summary>
        ''' <param name="digit">DTMF digit 0-9, A-D, *, or # </param>
        ''' <remarks> 1</remarks>
        Friend Declare Sub iaxc_send_dtmf Lib "iaxclient.dll" (ByVal digit As Char)

        ''' <summary>
        ''' send a signalling text message to other end. 
        ''' </summary>
        ''' <param name="textAddr"> *text - null terminated string to send</param>
        Friend Declare Sub iaxc_send_text Lib "iaxclient.dll" (ByVal textAddr As Int32)

        ''' <summary>
        ''' Send a URL to the other end.
        ''' </summary>
        ''' <param name="urlAddr"> url to send. </param>
        ''' <param name="link"> may be set to IAXC_LINK_BROKEN to
        ''' indicate a broken link (for certain call types, such
        ''' as HTML clicks from a web page, apps should close or
        ''' redirect to the previous page, etc. For most other calls,
        ''' this parameter is ignored.
        ''' </param>
        ''' <returns> 0 on success, 1 on failure. </returns>
        ''' <remarks>Deprecated: Warning, if you're using iaxc_start_processing_thread() then you need to protect against events coming in while you are processing this function.  Easier, just to use the message callback instead.  If you do this it cannot return values, obviously.  If you need to get a return value then you will need to add some events to the program and not just return values from API functions.</remarks>
        Friend Declare Function iaxc_send_url Lib "iaxclient.dll" (ByVal urlAddr As Int32, ByVal link As Int32) As Integer

        ''' <summary>
        ''' Set audio output.
        ''' </summary>
        ''' <param name="output">which output to seriously play audio on. Can be IAXC_OUTPUT_SPEAKER (0) or IAXC_OUTPUT_PRIMARY (1) or IAXC_OUTPUT_HEADPHONE (1).  To send audio to both set this function as many times as necessary.</param>
        Friend Declare Sub iaxc_set_audio_output Lib "iaxclient.dll" (ByVal output As Int32)

        ''' <summary>
        ''' Set name and number. 
        ''' </summary>
        ''' <param name="nameAddr">pointer to name</param>
        ''' <param name="numberAddr">pointer to number</param>
        Friend Declare Sub iaxc_set_callerid Lib "iaxclient.dll" (ByVal nameAddr As Int32, ByVal numberAddr As Int32)

        ''' <summary>
        ''' set the function that will be used as the event callback, pass NULL to
        ''' terminal events.
        ''' </summary>
        ''' <param name="callBackDelegateAddr">pointer to the IAXClientWrapper delegate function used as the thread callback.
        ''' </param>
        Friend Declare Sub iaxc_set_event_callback Lib "iaxclient.dll" (ByVal callBackDelegateAddr As Int32)

        ''' <summary>
        ''' set the window and message to deliver callback information, both to
        ''' have been registered by the application as with RegisterMessage. NULL
        ''' terminates the entry in the table of messages. Only one message per HWND
        ''' is supported right now.
        ''' </summary>
        ''' <param name="hwnd">The window to have the message posted to.</param>
        ''' <param name="id">The message id.</param>
        ''' <returns> 0 on success, -1 on failure</returns>
        Friend Declare Function iaxc_set_event_callpost Lib "iaxclient.dll" (ByVal hwnd As Int32, ByVal id As Int32) As Integer

        ''' <summary>
        ''' set the input and output file for recording/playing audio to/from. 
        ''' 
        ''' If you want input from a sound file, pass a pointer to string containing
        ''' the file in inputFile.
        ''' 
        ''' If you want no input (silence), pass NULL (e.g., 0) in inputFile parameter.
        ''' 
        ''' If you want output to a file, pass a pointer to a string containing the
        ''' file in outputFile. Note: For C calls, the name will be an ANSI string,
        ''' but for VB 6.0 make sure you convert to VB unicode before calling this
        ''' function, and that you convert FROM VB unicode to ansi when doing the
        ''' receive callback in VB 6.0 or unicode will be displayed at first. For none, pass NULL.
        ''' </summary>
        ''' <param name="inputFileAddr">AudioFile for input</param>
        ''' <param name="outputFileAddr">AudioFile for output</param>
        ''' <returns> 0 on success, -1 on failure </returns>
        Friend Declare Function iaxc_set_files Lib "iaxclient.dll" (ByVal inputFileAddr As Int32, ByVal outputFileAddr As Int32) As Integer

        ''' <summary>
        ''' Set filtering options.
        ''' </summary>
        ''' <param name="filters">Filters are taken from the bit mask from
        ''' (IAXC_FILTER_AGC and/or IAXC_FILTER_DENOISE, above)</param>
        ''' <remarks>*new to 2005*</remarks>
        Friend Declare Sub iaxc_set_filters Lib "iaxclient.dll" (ByVal filters As Int32)

        ''' <summary>
        ''' set formats
        ''' </summary>
        ''' <param name="preferred">preferred audio format. If this is zero, then disable media
        '''               (set your format to zero, allows to zero, and set "pref-only")</param>
        ''' <param name="allows">allowed audio formats, together (ORed) as needed</param>
        ''' <remarks>*new to 2004*</remarks>
        Friend Declare Sub iaxc_set_formats Lib "iaxclient.dll" (ByVal preferred As Int32, ByVal allows As Int32)

        ''' <summary>
        ''' set preference for minimum outgoing framesize
        ''' </summary>
        ''' <param name="samples">number of samples per outgoing frame (theoretically
        '''                can be independent of formats chosen). Actual choice
        '''                will be as small as possible after ensuring that this
        '''                value is met. 20 ms is a common value for this (160
        '''                samples at 8kHz.  The default is 160 for this version.</param>
        ''' <remarks>*new to 2006*</remarks>
        Friend Declare Sub iaxc_set_min_outgoing_framesize Lib "iaxclient.dll" (ByVal samples As Int32)

        ''' <summary>
        ''' Set the networking functions. You can use <code>native_network_calls</code>
        ''' as a parameter to specify standard network calls provided within the
        ''' library native implementation.
        ''' </summary>
        ''' <param name="sendToFunctionDelegateAddr">This function takes the following arguments:
        '''                iaxc_sendto(const void *, int len, int adflags, struct sockaddr *, int slen)</param>
        ''' <param name="recvFromFunctionDelegateAddr">iaxc_recvfrom(void *, int max, int adflags, struct sockaddr *, int *slen)</param>
        Friend Declare Sub iaxc_set_networking Lib "iaxclient.dll" (ByVal sendToFunctionDelegateAddr As Int32, ByVal recvFromFunctionDelegateAddr As Int32)

        ''' <summary>
        ''' if called, and the system supports it, sets port binding on source
        ''' udp port
        ''' </summary>
        ''' <param name="udpPort">udp port of your choice</param>
        Friend Declare Sub iaxc_set_preferred_source_udp_port Lib "iaxclient.dll" (ByVal udpPort As Int32)

        ''' <summary>
        ''' Set silence threshold
        ''' </summary>
        ''' <param name="val"> silence threshold to use. 0 &lt;= val &lt; 1.  Silence will usually be a val that is very small such as 0.01, while music will typically be at ~ 0.8.  When set to 0 then the DTX of Speex becomes turned off while when it is set to 1 then only full silence will be compressed.  To find out what this value should be it would be best to first call iaxc_input_level_get() and use the value returned from that to see where the number becomes around 0.  Without the Silence Reduction Encoding technique (known as Discontinuous Transmission or DTX) Speex would eat up your CPU usage for no reason.</param>
        Friend Declare Sub iaxc_set_silence_threshold Lib "iaxclient.dll" (ByVal val As Double)

        ''' <summary>
        ''' Set speex settings. This enables Variable Bit Rate (VBR) and native
        ''' Discontinuous Transmission (DTX).  There are presently two methods of
        ''' DTX, one is within the library and the other is within Speex.
        ''' </summary>
        ''' <param name="decodeEnhance"> If an expensive postfilter is to be used in decoding. Set to 0 to disable, 1 to enable.</param>
        ''' <param name="quality"> Quality numer between 0.0 and 10.0 -- this is how good the compression will be.</param>
        ''' <param name="bitrate"> Bitrate to be used in Bits Per Second or 0 to use CBR/ABR</param>
        ''' <param name="vbr"> Set to 1 to enable Variable Bit Rate (VBR) -- Maximum Bit Rate = ABR (or if ABR not set then the highest bit rate will be used. Alternatively bitrate may be set instead.)</param>
        ''' <param name="abr">If 1 to enable Available/Average Bit Rate (ABR) then the average bit rate will be set to the value set.  Overrides VBR if VBR is set.</param>
        ''' <param name="complexity"> Determines how much CPU will be consumed trying to get the best compression.  Between 1 and 10 getting close to 10 just gives you a percentage difference from 8 at a high CPU usage.  Values are from 1 to 10.</param>
        Friend Declare Sub iaxc_set_speex_settings Lib "iaxclient.dll" (ByVal decodeEnhance As Int32, ByVal quality As Single, ByVal bitrate As Int32, ByVal vbr As Int32, ByVal abr As Int32, ByVal complexity As Int32)

        ''' <summary>
        ''' free up allocated IAX resource
        ''' </summary>
        ''' <remarks>1</remarks>
        Friend Declare Sub iaxc_shutdown Lib "iaxclient.dll" ()

        ''' <summary>
        ''' start processing thread. This causes events to occur through the created
        ''' event thread, and otherwise causes callbacks to happen automatically from
        ''' inside the iax initialized library.
        ''' </summary>
        ''' <returns> 0 on success, -1 on failure </returns>
        ''' <remarks>1</remarks>
        Friend Declare Function iaxc_start_processing_thread Lib "iaxclient.dll" () As Integer

        ''' <summary>
        ''' stop processing thread. 
        ''' 
        ''' If you start the thread using iaxc_start_processing_thread, you must call
        ''' this function before iaxc_shutdown to assure clean shutdown.
        ''' </summary>
        ''' <returns> 0 on success, -1 on failure</returns>
        ''' <remarks>1</remarks>
        Friend Declare Function iaxc_stop_processing_thread Lib "iaxclient.dll" () As Integer

        ''' <summary>
        ''' stop a sound started with iaxc_play_sound
        ''' </summary>
        ''' <param name="id">sound id returned from iaxc_play_sound</param>
        ''' <returns>0 on success, -1 on failure</returns>
        Friend Declare Function iaxc_stop_sound Lib "iaxclient.dll" (ByVal id As Int32) As Integer

        ''' <summary>
        ''' Resume sending and receiving audio on this call.
        ''' </summary>
        ''' <param name="callno">call ID (call to unquelch) or -1 for "all prev-quelched calls"</param>
        ''' <returns>0 on success, -1 on failure.</returns>
        ''' <remarks>Warning, if you're using iaxc_start_processing_thread() then you need to protect against events coming in while you are processing this function.  Easier, just to use the message callback instead.  If you do this it cannot return values, obviously.  If you need to get a return value then you will need to add some events to the program and not just return values from API functions.</remarks>
        Friend Declare Function iaxc_unquelch Lib "iaxclient.dll" (ByVal callno As Int32) As Integer

        ''' <summary>
        ''' unregister from host
        ''' </summary>
        ''' <param name="id">ID from iaxc_register</param>
        ''' <returns> 0 on success, -1 on failure</returns>
        Friend Declare Function iaxc_unregister Lib "iaxclient.dll" (ByVal id As Int32) As Integer

        ''' <summary>
        '''  Returns an encoded version where:
        '''                   bits 31-16 are the currently supported API major version
        '''                   bits 15-0  are the currently supported API minor version
        '''                           
        '''                   This can be used to verify compatibility of header file API
        '''                   and current linked library. 
        ''' </summary>
        ''' <returns>current encoded version string</returns>
        Friend Declare Function iaxc_version Lib "iaxclient.dll" (ByVal versionStringAddr As Int32) As Integer
    End Module
End Namespace
