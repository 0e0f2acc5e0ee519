' Declares the bindings from managed code into one native client library: session logon and
' logoff, a queue of pending events that is read one record at a time, and lookup, read, write and
' delete calls for pumps, hoses, deliveries, grades, tanks, attendants, card clients, card reads,
' ZigBee nodes, sensors, log events and sale items. Every member is Shared by rule of the
' language, so callers write EZInterface.Name(...) and never need an instance. The runtime loads
' the library from its fixed absolute path the first time any declared function is called. Results
' come back through ByRef arguments that the native side writes into the caller's variables.
' Within a family, the Ex, Ex2, Ex3 and Ex4 variants insert or append parameters, and arguments
' bind by position, so each call must list its variables in exactly the declared order and type.
Imports System.Runtime.InteropServices

''' <summary>
''' The class holds no instance state: the constants are implicitly Shared, and so is each Declare,
''' so the class serves only as a container for the bindings. No Declare here carries an Ansi,
''' Unicode or Auto modifier, so String arguments use the ANSI default of Declare statements.
''' Characters outside the system code page therefore cannot pass through unchanged in names, tags
''' or plates. A missing library file raises DllNotFoundException on the first call, not at startup.
''' A name the library does not export raises EntryPointNotFoundException only when that particular
''' function is first called.
''' </summary>
Public Class EZInterface


    'Events sinking handler type
    Public Const SINK_MINIMAL_PUMP_EVENT As Integer = &H1
    ''' <summary>
    ''' Each SINK_ constant sets exactly one bit, from &amp;H1 (bit 0) up to &amp;H20000 (bit 17),
    ''' so any of them can be combined with Or into one mask without overlap. For example,
    ''' SINK_FULL_PUMP_EVENT Or SINK_DELIVERY_EVENT is &amp;H2 Or &amp;H4 = &amp;H6. A test such as
    ''' (mask And SINK_DELIVERY_EVENT) &lt;&gt; 0 then picks out that single flag.
    ''' </summary>
    Public Const SINK_FULL_PUMP_EVENT As Integer = &H2
    ''' <summary>
    ''' &amp;H4 is 4 decimal, bit 2. Masks built from these flags are plain Integer values, so they
    ''' can be stored, compared or passed wherever an Integer is expected, with no conversion.
    ''' </summary>
    Public Const SINK_DELIVERY_EVENT As Integer = &H4
    ''' <summary>
    ''' &amp;H8 is bit 3. Removing one flag from an existing mask takes And Not: &amp;HE And Not
    ''' &amp;H8 leaves &amp;H6, and the other two bits stay set.
    ''' </summary>
    Public Const SINK_SERVER_EVENT As Integer = &H8
    ''' <summary>
    ''' &amp;H10 is 16 decimal, bit 4. It is the first flag whose hexadecimal spelling has two
    ''' digits, which is easy to misread when masks are compared by eye.
    ''' </summary>
    Public Const SINK_CLIENT_EVENT As Integer = &H10
    ''' <summary>
    ''' &amp;H20 is 32 decimal, not 20. The &amp;H prefix makes every value here hexadecimal, so in
    ''' a decimal log 32 stands for this flag alone, while 20 would mean &amp;H10 Or &amp;H4.
    ''' </summary>
    Public Const SINK_ZERO_DELIVERY_EVENT As Integer = &H20
    ''' <summary>
    ''' &amp;H40 is 64 decimal, bit 6. Adding it to a mask that already contains it changes nothing,
    ''' because Or is idempotent: &amp;H46 Or &amp;H40 is still &amp;H46.
    ''' </summary>
    Public Const SINK_CARD_READ_EVENT As Integer = &H40
    ''' <summary>
    ''' &amp;H80 is 128, the highest bit of the low byte. Up to this flag, a mask would still fit in
    ''' a Byte.
    ''' </summary>
    Public Const SINK_ZB_STATUS_EVENT As Integer = &H80
    ''' <summary>
    ''' &amp;H100 is 256, the first flag beyond the low byte. A mask holding it or any later flag
    ''' raises OverflowException if narrowed with CByte, because Byte ends at 255.
    ''' </summary>
    Public Const SINK_LOG_EVENT_EVENT As Integer = &H100
    ''' <summary>
    ''' &amp;H200 is 512, bit 9. Combined with the log flag above, &amp;H100 Or &amp;H200 gives
    ''' &amp;H300, which is 768.
    ''' </summary>
    Public Const SINK_SALE_ITEM_EVENT As Integer = &H200
    ''' <summary>
    ''' &amp;H400 is 1024, bit 10. It is the first of the flags whose names start with SINK_DB_.
    ''' </summary>
    Public Const SINK_DB_HOSE_ETOTS_EVENT As Integer = &H400
    ''' <summary>
    ''' &amp;H800 is 2048, bit 11. Together with &amp;H400 it forms &amp;HC00 (3072), covering both
    ''' of the first two SINK_DB_ flags.
    ''' </summary>
    Public Const SINK_DB_TANK_STATUS_EVENT As Integer = &H800
    ''' <summary>
    ''' &amp;H1000 is 4096, bit 12. The SINK_DB_ flags run on through &amp;H8000, so &amp;H400 Or
    ''' &amp;H800 Or &amp;H1000 Or &amp;H2000 Or &amp;H4000 Or &amp;H8000 = &amp;HFC00 selects all
    ''' six of them.
    ''' </summary>
    Public Const SINK_DB_LOG_EVENT As Integer = &H1000
    ''' <summary>
    ''' &amp;H2000 is 8192, bit 13. Its name differs from SINK_DB_LOG_EVENT only by _DEL, so the two
    ''' are easy to confuse, but their bits do not overlap.
    ''' </summary>
    Public Const SINK_DB_LOG_DEL_EVENT As Integer = &H2000
    ''' <summary>
    ''' &amp;H4000 is 16384, bit 14, the last flag that still fits in a positive Short.
    ''' </summary>
    Public Const SINK_DB_CLEAR_DEL_EVENT As Integer = &H4000
    ''' <summary>
    ''' As an Integer literal, &amp;H8000 is 32768 and stays positive. The same bit pattern as a
    ''' 16-bit Short would be -32768, so widening or narrowing a mask through Short changes its sign
    ''' and value.
    ''' </summary>
    Public Const SINK_DB_STACK_DEL_EVENT As Integer = &H8000
    ''' <summary>
    ''' &amp;H10000 is 65536, which needs bit 16 and cannot be held in a Short at all. The constants
    ''' are declared Integer so that this flag and the next still fit.
    ''' </summary>
    Public Const SINK_DB_ATT_LOGON_EVENT As Integer = &H10000
    ''' <summary>
    ''' &amp;H20000 is 131072, bit 17, the highest flag. Or-ing all eighteen constants gives
    ''' &amp;H3FFFF, which is 262143, the largest mask these flags can form.
    ''' </summary>
    Public Const SINK_DB_ATT_LOGOFF_EVENT As Integer = &H20000

    ' <summary>
    ' Logons this instance.
    ' </summary>
    ' <param name="ClientID">The client identifier.</param>
    ' <param name="ClientType">Type of the client.</param>
    ' <param name="EventHandle">The event handle.</param>
    ' <param name="hWnd">The h WND.</param>
    ' <param name="wMsg">The w MSG.</param>
    ' <returns></returns>
    Public Declare Function ClientLogon Lib "C:\Valor5\Ezetec\EZClient.dll" (
                                                                      ByRef ClientID As Integer,
                                                                      ByRef ClientType As Integer,
                                                                      ByRef EventHandle As Integer,
                                                                      ByRef hWnd As IntPtr,
                                                                      ByRef wMsg As Integer) As Integer
    ''' <summary>
    ''' Unlike ClientLogon above, whose five arguments are all ByRef, every parameter here is passed
    ''' by value, so the library receives copies and cannot write anything back into the caller's
    ''' variables. The MarshalAs attribute sends Server as a BSTR instead of an ANSI string.
    ''' ClientType, CallPortNo and EventsPortNo are Short, which holds -32768 to 32767: CShort(8000)
    ''' is fine, but CShort(40000) raises OverflowException before the call is made. hWnd is
    ''' pointer-sized through IntPtr. The result is Integer, so it can be compared directly with no
    ''' conversion.
    ''' </summary>
    Public Declare Function ClientLogonEx Lib "C:\Valor5\Ezetec\EZClient.dll" (
                                                                      ClientID As Integer,
                                                                      ClientType As Short,
                                                                      <MarshalAs(UnmanagedType.BStr)> Server As String,
                                                                      CallPortNo As Short,
                                                                      EventsPortNo As Short,
                                                                      CallTimeout As Integer,
                                                                      EventHandle As Integer,
                                                                      hWnd As IntPtr,
                                                                      wMsg As Integer) As Integer
    ''' <summary>
    ''' VersionStr has no As clause, so the language types it as Object. It is still ByRef, so the
    ''' native side works on the caller's variable itself, not on a copy. Compare ServerVersion just
    ''' below, which declares the same single argument as String.
    ''' </summary>
    Public Declare Function DllVersion Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef VersionStr) As Object
    'This string has to be allocated before calling this function using the VB makestring() function
    Public Declare Function ServerVersion Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef VersionStr As String) As Object
    'The client Is also logged off automatically by closing the Library calling the LibraryTerminate() Function
    'In addition the client Is automatically logged off by the Library when the client connection with the server Is lost,
    'so this function Is mostly meant for testing purposes
    Public Declare Function ClientLogoff Lib "C:\Valor5\Ezetec\EZClient.dll" () As Integer
    ''' <summary>
    ''' Both arguments are ByRef Integers that the library writes through. A caller must pass
    ''' variables: a literal or an expression passed ByRef goes through a hidden temporary, and
    ''' whatever the library writes there is lost. A property passed ByRef is copied back into the
    ''' property after the call returns.
    ''' </summary>
    Public Declare Function ClientStatus Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpsReserved As Integer,
                                                                              ByRef DeliveriesLocked As Integer) As Object
    ''' <summary>
    ''' Takes no arguments, so its whole outcome is the returned Object. That value must be
    ''' converted, for example with CInt, before arithmetic or a numeric comparison, because the
    ''' declared type is Object.
    ''' </summary>
    Public Declare Function TestConnection Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    'LicenseType must be allocated before the call, use the VB makelong() Function for this purpose
    Public Declare Function LicenseStatus Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object
    ''' <summary>
    ''' The single ByRef Integer receives the licence type. In VB.NET, passing a declared Integer
    ''' variable is enough, because ByRef hands the library the address of that existing 32-bit
    ''' variable; no separate allocation step is needed.
    ''' </summary>
    Public Declare Function GetLicenseType Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef LicenseType As Integer) As Object

    'Section, Key and Value parameters must be allocated before the call, use the VB makestring() Function for this purpose
    Public Declare Function GetIniValue Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Section As String,
                                                                             ByRef Key As String,
                                                                             ByRef Value As String) As Object
    'This function is able to modify only the ini values related to the EMS database configuration as: servername, user and password
    Public Declare Function SetIniValue Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Section As String,
                                                                             ByRef Key As String,
                                                                             ByRef Value As String) As Object

    'Count must be allocated before the call, use the VB makelong() function for this purpose
    Public Declare Function GetClientsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' DateTime is passed by value, so the library gets a copy of the Date and the caller's
    ''' variable is left untouched. The Integer result can be tested directly, unlike the Object
    ''' results of most other calls.
    ''' </summary>
    Public Declare Function SetDateTime Lib "C:\Valor5\Ezetec\EZClient.dll" (DateTime As Date) As Integer
    ''' <summary>
    ''' The mirror of SetDateTime: here the Date is ByRef, so the library writes the current value
    ''' into the caller's variable. A Date declared with Dim starts at #1/1/0001#, so that value
    ''' after the call means nothing was written.
    ''' </summary>
    Public Declare Function GetDateTime Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DateTime As Date) As Object

    ''' <summary>
    ''' Res is taken by value as an Integer, and the result comes back as a .NET String. Most calls
    ''' in this class return Object, so their result must be converted first, for example
    ''' ResultString(CInt(EZInterface.TestConnection())), because Option Strict On rejects an
    ''' implicit Object-to-Integer narrowing.
    ''' </summary>
    Public Declare Function ResultString Lib "C:\Valor5\Ezetec\EZClient.dll" (Res As Integer) As String


    ' <summary>
    ' Checks the socket closed.
    ' </summary>
    ' <param name="lParam">DO NOT SET from client code</param>
    ' <returns>True if socket connection was closed</returns>
    ' <remarks></remarks>
    Public Declare Function CheckSocketClosed Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef lParam As Integer) As Object

    'Database Event retrieval functions <start>

    Public Declare Function GetNextDBTankStatusEventEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef TankID As Integer,
                             ByRef GaugeVolume As Double,
                             ByRef GaugeTCVolume As Double,
                             ByRef GaugeUllage As Double,
                             ByRef GaugeTemperature As Double,
                             ByRef GaugeLevel As Double,
                             ByRef GaugeWaterVolume As Double,
                             ByRef GaugeWaterLevel As Double,
                             ByRef TankNumber As Integer,
                             ByRef TankName As String,
                             ByRef GradeID As Integer,
                             ByRef GradeName As String,
                             ByRef Type As Integer,
                             ByRef Capacity As Double,
                             ByRef Diameter As Double,
                             ByRef GaugeID As Integer,
                             ByRef ProbeNo As Integer,
                             ByRef State As Integer,
                             ByRef AlarmsMask As Integer) As Object

    'Database Event retrieval functions <end>

    'Before calling this function you must make sure that you are not already inside of it otherwise unbalanced parsing state may occur
    Public Declare Function ProcessEvents Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Count is a ByRef Integer the library fills. A freshly declared Integer starts at 0, so if
    ''' nothing is written, a loop bounded by Count simply runs zero times.
    ''' </summary>
    Public Declare Function GetEventsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object
    ''' <summary>
    ''' Only the type arrives here, through a ByRef Integer, and no event fields come with it. Each
    ''' GetNext...Event declaration below expects a different list of output variables, so this
    ''' value is what decides which of them a caller prepares and calls.
    ''' </summary>
    Public Declare Function GetNextEventType Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Type As Integer) As Object
    ''' <summary>
    ''' Takes no arguments, so the event it drops is fixed by the library's own state, not by
    ''' anything the caller passes. It is the way to skip an event whose type the caller has no
    ''' handler for.
    ''' </summary>
    Public Declare Function DiscardNextEvent Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object
    'Pump Event retrieval functions <start>
    'The GradeName And ShortGradeName parameters must be allocated before the call, use the VB makestring()
    '   Function for this purpose

    Public Declare Function GetNextPumpEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpID As Integer,
                                                                                 ByRef PumpNumber As Integer,
                                                                                 ByRef State As Integer,
                                                                                 ByRef ReservedFor As Integer,
                                                                                 ByRef ReservedBy As Integer,
                                                                                 ByRef HoseID As Integer,
                                                                                 ByRef HoseNumber As Integer,
                                                                                 ByRef GradeID As Integer,
                                                                      ByRef GradeName As String, ByRef ShortGradeName As String,
                                                                                 ByRef PriceLevel As Double,
                                                                                 ByRef Price As Double,
                                                                                 ByRef Volume As Double,
                                                                                 ByRef Value As Double,
                                                                                 ByRef StackSize As Integer) As Object

    ''' <summary>
    ''' The first fifteen parameters match GetNextPumpEvent above, in the same order, followed by
    ''' fifteen more from PumpName through VolumeFormat. PriceLevel is Integer here, whereas
    ''' GetNextPumpEvent declares it Double, so switching from one call to the other needs a
    ''' variable of a different type in that position, not just extra trailing variables.
    ''' </summary>
    Public Declare Function GetNextPumpEventEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpID As Integer,
                                                             ByRef PumpNumber As Integer,
                                                             ByRef StateAs As Integer,
                                                             ByRef ReservedFor As Integer,
                                                             ByRef ReservedBy As Integer,
                                                             ByRef HoseID As Integer, ByRef HoseNumber As Integer,
                                                             ByRef GradeID As Integer,
                                                             ByRef GradeName As String,
                                                             ByRef ShortGradeName As String,
                                                             ByRef PriceLevel As Integer,
                                                             ByRef Price As Double,
                                                             ByRef Volume As Double,
                                                             ByRef Value As Double,
                                                             ByRef StackSize As Integer,
                                                             ByRef PumpName As String,
                                                             ByRef PhysicalNumber As Integer,
                                                             ByRef Side As Integer,
                                                             ByRef Address As Integer,
                                                             ByRef PriceLevel1 As Integer,
                                                             ByRef PriceLevel2 As Integer,
                                                             ByRef Type As Integer,
                                                             ByRef PortID As Integer,
                                                             ByRef AuthMode As Integer,
                                                             ByRef StackMode As Integer,
                                                             ByRef PrepayAllowed As Integer,
                                                             ByRef PreauthAllowed As Integer,
                                                             ByRef PriceFormat As Integer,
                                                             ByRef ValueFormat As Integer,
                                                             ByRef VolumeFormat As Integer) As Object

    ''' <summary>
    ''' This is not a plain extension of GetNextPumpEventEx. HosePhysicalNumber is inserted after
    ''' HoseNumber, GradeNumber is inserted after GradeID, and no StackSize follows Value. Tag, four
    ''' attendant fields and four card-client fields are appended, for 40 in all. Since binding is
    ''' positional, a call copied from Ex needs these insertions and removals, or every later
    ''' argument shifts by one place.
    ''' </summary>
    Public Declare Function GetNextPumpEventEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpID As Integer,
                                                             ByRef PumpNumber As Integer,
                                                             ByRef State As Integer,
                                                             ByRef ReservedFor As Integer,
                                                             ByRef ReservedBy As Integer,
                                                             ByRef HoseID As Integer, ByRef HoseNumber As Integer,
                                                             ByRef HosePhysicalNumber As Integer,
                                                             ByRef GradeID As Integer,
                                                             ByRef GradeNumber As Integer,
                                                             ByRef GradeName As String,
                                                             ByRef ShortGradeName As String,
                                                             ByRef PriceLevel As Integer,
                                                             ByRef Price As Double,
                                                             ByRef Volume As Double,
                                                             ByRef Value As Double,
                                                             ByRef PumpName As String,
                                                             ByRef PhysicalNumber As Integer,
                                                             ByRef Side As Integer,
                                                             ByRef Address As Integer,
                                                             ByRef PriceLevel1 As Integer,
                                                             ByRef PriceLevel2 As Integer,
                                                             ByRef Type As Integer,
                                                             ByRef PortID As Integer,
                                                             ByRef AuthMode As Integer,
                                                             ByRef StackMode As Integer,
                                                             ByRef PrepayAllowed As Integer,
                                                             ByRef PreauthAllowed As Integer,
                                                             ByRef PriceFormat As Integer,
                                                             ByRef ValueFormat As Integer,
                                                             ByRef VolumeFormat As Integer,
                                                             ByRef Tag As Integer,
                                                             ByRef AttendantID As Integer,
                                                             ByRef AttendantNumber As Integer,
                                                             AttendantName As String,
                                                             ByRef AttendantTag As Integer,
                                                             ByRef CardClientID As Integer,
                                                             ByRef CardClientNumber As Integer,
                                                             ByRef CardClientName As String,
                                                             ByRef CardClientTag As Integer) As Object

    ''' <summary>
    ''' Same order as GetNextPumpEventEx2, with StackSize put back between Value and PumpName and
    ''' CurFlowRate and PeakFlowRate appended as Doubles, for 43 parameters. Moving a call from Ex2
    ''' to Ex3 therefore needs a new variable in the middle of the list as well as two at the end.
    ''' </summary>
    Public Declare Function GetNextPumpEventEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpID As Integer,
                                                             ByRef PumpNumber As Integer,
                                                             ByRef State As Integer,
                                                             ByRef ReservedFor As Integer,
                                                             ByRef ReservedBy As Integer,
                                                             ByRef HoseID As Integer,
                                                             ByRef HoseNumber As Integer,
                                                             ByRef HosePhysicalNumber As Integer,
                                                             ByRef GradeID As Integer,
                                                             ByRef GradeNumber As Integer,
                                                             ByRef GradeName As String,
                                                             ByRef ShortGradeName As String,
                                                             ByRef PriceLevel As Integer,
                                                             ByRef Price As Double,
                                                             ByRef Volume As Double,
                                                             ByRef Value As Double,
                                                             ByRef StackSize As Integer,
                                                             ByRef PumpName As String,
                                                             ByRef PhysicalNumber As Integer,
                                                             ByRef Side As Integer,
                                                             ByRef Address As Integer,
                                                             ByRef PriceLevel1 As Integer,
                                                             ByRef PriceLevel2 As Integer,
                                                             ByRef Type As Integer,
                                                             ByRef PortID As Integer,
                                                             ByRef AuthMode As Integer,
                                                             ByRef StackMode As Integer,
                                                             ByRef PrepayAllowed As Integer,
                                                             ByRef PreauthAllowed As Integer,
                                                             ByRef PriceFormat As Integer,
                                                             ByRef ValueFormat As Integer,
                                                             ByRef VolumeFormat As Integer,
                                                             ByRef Tag As Integer,
                                                             ByRef AttendantID As Integer,
                                                             ByRef AttendantNumber As Integer,
                                                             ByRef AttendantName As String,
                                                             ByRef AttendantTag As Integer,
                                                             ByRef CardClientID As Integer,
                                                             ByRef CardClientNumber As Integer,
                                                             ByRef CardClientName As String,
                                                             ByRef CardClientTag As Integer,
                                                             ByRef CurFlowRate As Double,
                                                             ByRef PeakFlowRate As Double) As Object
    'Pump Event retrieval functions <end>

    'Delivery Event retrieval functions <start>

    'This function is deprecated and maintained only for backward compatibility - Use GetNextDeliveryEventEx and the following
    Public Declare Function GetNextDeliveryEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                                     ByRef PumpID As Integer,
                                                                     ByRef PumpNumber As Integer,
                                                                     ByRef HoseID As Integer,
                                                                     ByRef HoseNumber As Integer,
                                                                     ByRef GradeID As Integer,
                                  ByRef GradeName As String,
                                  ByRef ShortGradeName As String,
                                                                     ByRef PriceLevel As Integer,
                                                                     ByRef Price As Double,
                                                                     ByRef Volume As Double,
                                                                     ByRef Value As Double,
                                                                     ByRef DeliveryState As Integer,
                                                                     ByRef DeliveryType As Integer,
                                                                     ByRef LockedBy As Integer,
                                                                     ByRef ReservedBy As Integer,
                                                                     ByRef Age As Integer,
                                                                     ByRef CompletedDT As Date,
                                                                     ByRef AttendantID As Integer) As Object

    ''' <summary>
    ''' The first nineteen parameters repeat GetNextDeliveryEvent, from DeliveryID through
    ''' AttendantID, in the same order. VolumeETot, Volume2ETot and ValueETot are appended as
    ''' Doubles.
    ''' </summary>
    Public Declare Function GetNextDeliveryEventEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                                       ByRef PumpID As Integer,
                                                                       ByRef PumpNumber As Integer,
                                                                       ByRef HoseID As Integer,
                                                                       ByRef HoseNumber As Integer,
                                                                       ByRef GradeID As Integer,
                                    ByRef GradeName As String,
                                    ByRef ShortGradeName As String,
                                                                       ByRef PriceLevel As Integer,
                                                                       ByRef Price As Double,
                                                                       ByRef Volume As Double,
                                                                       ByRef Value As Double,
                                                                       ByRef DeliveryState As Integer,
                                                                       ByRef DeliveryType As Integer,
                                                                       ByRef LockedBy As Integer,
                                                                       ByRef ReservedBy As Integer,
                                                                       ByRef Age As Integer,
                                                                       CompletedDT As Date,
                                                                       ByRef AttendantID As Integer,
                                                                       ByRef VolumeETot As Double,
                                                                       ByRef Volume2ETot As Double,
                                                                       ByRef ValueETot As Double) As Object

    ''' <summary>
    ''' Keeps the first nineteen parameters of GetNextDeliveryEvent. Instead of the three ETot
    ''' values of Ex, it appends an Old and a New triple (Volume, Volume2, Value) plus Tag and
    ''' Duration, 27 in all. A caller moving from Ex cannot reuse its three ETot variables in the
    ''' same positions.
    ''' </summary>
    Public Declare Function GetNextDeliveryEventEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                                     ByRef PumpID As Integer,
                                                                     ByRef PumpNumber As Integer,
                                                                     ByRef HoseID As Integer,
                                                                     ByRef HoseNumber As Integer,
                                                                     ByRef GradeID As Integer,
                                                                     ByRef GradeName As String,
                                                                     ByRef ShortGradeName As String,
                                                                     ByRef PriceLevel As Integer,
                                                                     ByRef Price As Double,
                                                                     ByRef Volume As DueDate,
                                                                     ByRef Value As Double,
                                                                     ByRef DeliveryState As Integer,
                                                                     ByRef DeliveryType As Integer,
                                                                     ByRef LockedBy As Integer,
                                                                     ByRef ReservedBy As Integer,
                                                                     ByRef Age As Integer,
                                                                     ByRef CompletedDT As Date,
                                                                     ByRef AttendantID As Integer,
                                                                     ByRef OldVolumeETot As Double,
                                                                     ByRef OldVolume2ETot As Double,
                                                                     ByRef OldValueETot As Double,
                                                                     ByRef NewVolumeETot As Double,
                                                                     ByRef NewVolume2ETot As Double,
                                                                     ByRef NewValueETot As Double,
                                                                     ByRef Tag As Integer,
                                                                     ByRef Duration As Integer) As Object

    ''' <summary>
    ''' The order is rebuilt rather than extended: DeliveryID is followed by the hose fields and
    ''' only then by the pump fields, so the second argument is HoseID, where Ex2 has PumpID. Tank,
    ''' grade number and code, Volume2, ClearedDT, and attendant and card-client details are added,
    ''' for 43 parameters. A call converted from Ex2 must be rewritten position by position.
    ''' </summary>
    Public Declare Function GetNextDeliveryEventEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                                     ByRef HoseID As Integer,
                                                                     ByRef HoseNumber As Integer,
                                                                     ByRef HosePhysicalNumber As Integer,
                                                                     ByRef PumpID As Integer,
                                                                     ByRef PumpNumber As Integer,
                                                                     ByRef PumpName As String,
                                                                     ByRef TankID As Integer,
                                                                     ByRef TankNumber As Integer,
                                                                     ByRef TankName As String,
                                                                     ByRef GradeID As Integer,
                                                                     ByRef GradeNumber As Integer,
                                                                     ByRef GradeName As String,
                                                                     ByRef GradeShortName As String,
                                                                     ByRef GradeCode As String,
                                                                     ByRef State As Integer,
                                                                     ByRef Type As Integer,
                                                                     ByRef Volume As Double,
                                                                     ByRef PriceLevel As Integer,
                                                                     ByRef Price As Double,
                                                                     ByRef Value As Double,
                                                                     ByRef Volume2 As Double,
                                                                     ByRef CompletedDT As Date,
                                                                     ByRef LockedBy As Integer,
                                                                     ByRef ReservedBy As Integer,
                                                                     ByRef AttendantID As Integer,
                                                                     ByRef Age As Integer,
                                                                     ByRef ClearedDT As Double,
                                                                     ByRef OldVolumeETot As Double,
                                                                     ByRef OldVolume2ETot As Double,
                                                                     ByRef OldValueETot As Double,
                                                                     ByRef NewVolumeETot As Double,
                                                                     ByRef NewVolume2ETot As Double,
                                                                     ByRef NewValueETot As Double,
                                                                     ByRef Tag As Integer, ByRef Duration As Integer,
                                                                     ByRef AttendantNumber As Integer,
                                                                     ByRef AttendantName As String,
                                                                     ByRef AttendantTag As Integer,
                                                                     ByRef CardClientID As Integer,
                                                                     ByRef CardClientNumber As Integer,
                                                                     ByRef CardClientName As String,
                                                                     ByRef CardClientTag As Integer) As Object

    ''' <summary>
    ''' Same 43 parameters as GetNextDeliveryEventEx3, in the same order, with PeakFlowRate appended
    ''' as a Double at the end.
    ''' </summary>
    Public Declare Function GetNextDeliveryEventEx4 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                                     ByRef HoseID As Integer,
                                                                     ByRef HoseNumber As Integer,
                                                                     ByRef HosePhysicalNumber As Integer,
                                                                     ByRef PumpID As Integer,
                                                                     ByRef PumpNumber As Integer,
                                                                     ByRef PumpName As String,
                                                                     ByRef TankID As Integer,
                                                                     ByRef TankNumber As Integer,
                                                                     ByRef TankName As String,
                                                                     ByRef GradeID As Integer,
                                                                     ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef GradeShortName As String, ByRef GradeCode As String,
                                                                     ByRef State As Integer,
                                                                     ByRef Type As Integer,
                                                                     ByRef Volume As Double,
                                                                     ByRef PriceLevel As Integer,
                                                                     ByRef Price As Double,
                                                                     ByRef Value As Double,
                                                                     ByRef Volume2 As Double,
                                                                     ByRef CompletedDT As Date,
                                                                     ByRef LockedBy As Integer,
                                                                     ByRef ReservedBy As Integer,
                                                                     ByRef AttendantID As Integer,
                                                                     ByRef Age As Integer,
                                                                     ByRef ClearedDT As Date,
                                                                     ByRef OldVolumeETot As Double,
                                                                     ByRef OldVolume2ETot As Double,
                                                                     ByRef OldValueETot As Double,
                                                                     ByRef NewVolumeETot As Double,
                                                                     ByRef NewVolume2ETot As Double,
                                                                     ByRef NewValueETot As Double,
                                                                     ByRef Tag As Integer, ByRef Duration As Integer,
                                                                     ByRef AttendantNumber As Integer,
                                                                     ByRef AttendantName As String,
                                                                     ByRef AttendantTag As Integer,
                                                                     ByRef CardClientID As Integer,
                                                                     ByRef CardClientNumber As Integer,
                                                                     ByRef CardClientName As String,
                                                                     ByRef CardClientTag As Integer,
                                                                     ByRef PeakFlowRate As Double) As Object
    'Delivery Event retrieval functions <end>

    'Sever Event retrieval cfunctions <start>

    Public Declare Function GetNextServerEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef EventID As Integer,
                                        ByRef EventText As String) As Object


    'Sever Event retrieval cfunctions <end>

    'Client Events retrieval and firing functions <start>

    Public Declare Function GetNextClientEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ClientID As Integer,
                                                  ByRef EventID As Integer,
                                      ByRef EventText As String) As Object
    ''' <summary>
    ''' Takes an EventID and text of the same shape as the pair GetNextClientEvent hands back,
    ''' without the leading ClientID. Both are ByRef, so EventStr must be a variable, and the
    ''' library may replace its contents.
    ''' </summary>
    Public Declare Function FireClientEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef EventID As Integer, ByRef EventStr As String) As Object

    'Client Events retrieval and firing functions <end>

    'Database Event retrieval functions <start>

    Public Declare Function GetNextDBLogEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef EventType As Integer,
                                   ByRef DeviceID As Integer,
                                   ByRef EventDT As Date,
                                   ByRef EventText As String) As Object

    ''' <summary>
    ''' Returns a narrower delivery record of twelve fields: there are no pump, grade or tank
    ''' fields, only HoseID. To show those details, a caller looks the hose up afterwards, for
    ''' example through GetHoseSummary with the HoseID received here.
    ''' </summary>
    Public Declare Function GetNextDBLogDeliveryEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                            ByRef HoseID As Integer,
                                                            ByRef DeliveryState As Integer,
                                                            ByRef DeliveryType As Integer,
                                                            ByRef Volume As Double,
                                                            ByRef PriceLevel As Integer,
                                                            ByRef Price As Double,
                                                            ByRef Value As Double,
                                                            ByRef Volume2 As Double,
                                                            ByRef ReservedBy As Integer,
                                                            ByRef AttendantID As Integer,
                                                            ByRef DeliveryDT As Date) As Object

    ''' <summary>
    ''' All eight values, from PortID through MemFree, arrive as Integers through ByRef, so each
    ''' needs its own Integer variable, in the declared order.
    ''' </summary>
    Public Declare Function GetNextZB2GStatusEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PortID As Integer,
                                                            ByRef ZBAddress As Integer,
                                                            ByRef LQI As Integer,
                                                            ByRef RSSI As Integer,
                                                            ByRef ParZBAddress As Integer,
                                                            ByRef ZBChannel As Integer,
                                                            ByRef MemBlocks As Integer,
                                                            ByRef MemFree As Integer) As Object

    ''' <summary>
    ''' Carries the same delivery ID and type that ClearDelivery takes as arguments, plus ClearedBY,
    ''' ClearedDT and AttendantID, so one event reports both what was cleared and by whom.
    ''' </summary>
    Public Declare Function GetNextDBClearDeliveryEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer,
                                                            ByRef DeliveryType As Integer,
                                                            ByRef ClearedBY As Integer,
                                                            ByRef ClearedDT As Date,
                                                            ByRef AttendantID As Integer) As Object

    ''' <summary>
    ''' Only the delivery ID is delivered. Any further detail has to be fetched separately with that
    ''' ID, through one of the GetDeliveryProperties or GetDeliverySummary calls.
    ''' </summary>
    Public Declare Function GetNextDBStackDeliveryEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef DeliveryID As Integer) As Object

    ''' <summary>
    ''' Reports Volume and Value next to VolumeETot and ValueETot for one HoseID, four Doubles in
    ''' that order. Mixing up the second and fourth Double variables would go unnoticed at compile
    ''' time, because all four share one type.
    ''' </summary>
    Public Declare Function GetNextDBHoseETotalsEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef HoseID As Integer,
                                                            ByRef Volume As Double,
                                                            ByRef Value As Double,
                                                            ByRef VolumeETot As Double,
                                                            ByRef ValueETot As Double) As Object

    ''' <summary>
    ''' Repeats GetNextDBHoseETotalsEvent's first five parameters, then appends the hose number,
    ''' pump, tank and grade identities, 15 in all. The caller gets names and numbers along with the
    ''' totals and saves separate lookups.
    ''' </summary>
    Public Declare Function GetNextDBHoseETotalsEventEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef HoseID As Integer,
                                                                  ByRef Volume As Double,
                                                                  ByRef Value As Double,
                                                                  ByRef VolumeETot As Double,
                                                                  ByRef ValueETot As Double,
                                                                  ByRef HoseNumber As Integer,
                                                                  ByRef HosePhysicalNumber As Integer,
                                                                  ByRef PumpID As Integer,
                                                                  ByRef PumpNumber As Integer,
                                                                  ByRef PumpName As String,
                                                                  ByRef TankID As Integer,
                                                                  ByRef TankNumber As Integer,
                                                                  ByRef TankName As String,
                                                                  ByRef GradeID As Integer,
                                                         ByRef GradeName As String) As Object


    ''' <summary>
    ''' Only two Integers come back, TableID and RowID. The record itself has to be read through the
    ''' matching Get call for that table.
    ''' </summary>
    Public Declare Function GetNextDBTriggerEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef TableID As Integer, ByRef RowID As Integer) As Object

    ''' <summary>
    ''' The AttendantID and PumpID pair has the same shape as the arguments of AttendantLogon
    ''' further down, so one handler can store both in the same variables.
    ''' </summary>
    Public Declare Function GetNextAttendantLogonEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef AttendantID As Integer,
                                                                ByRef PumpID As Integer) As Object

    ''' <summary>
    ''' A single ByRef AttendantID, the same shape as the argument of AttendantLogoff.
    ''' </summary>
    Public Declare Function GetNextAttendantLogoffEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef AttendantID As Integer) As Object

    ''' <summary>
    ''' Eight parameters: TankID and seven gauge readings, all Doubles except TankID. The Ex and Ex2
    ''' forms below extend this list in order.
    ''' </summary>
    Public Declare Function GetNextDBTankStatusEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef TankID As Integer,
                                ByRef GaugeVolume As Double,
                                ByRef GaugeTCVolume As Double,
                                ByRef GaugeUllage As Double,
                                ByRef GaugeTemperature As Double,
                                ByRef GaugeLevel As Double,
                                ByRef GaugeWaterVolume As Double,
                                ByRef GaugeWaterLevel As Double) As Object


    ''' <summary>
    ''' The first eight parameters match GetNextDBTankStatusEvent, followed by TankNumber, TankName,
    ''' GradeID, GradeName, Type, Capacity, Diameter, GaugeID and ProbeNo.
    ''' GetNextDBTankStatusEventEx2 near the top of the class adds State and AlarmsMask after
    ''' ProbeNo.
    ''' </summary>
    Public Declare Function GetNextDBTankStatusEventEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef TankID As Integer,
                             ByRef GaugeVolume As Double,
                             ByRef GaugeTCVolume As Double,
                             ByRef GaugeUllage As Double,
                             ByRef GaugeTemperature As Double,
                             ByRef GaugeLevel As Double,
                             ByRef GaugeWaterVolume As Double,
                             ByRef GaugeWaterLevel As Double,
                             ByRef TankNumber As Integer,
                             ByRef TankName As String,
                             ByRef GradeID As Integer,
                             ByRef GradeName As String,
                             ByRef Type As Integer,
                             ByRef Capacity As Double,
                             ByRef Diameter As Double,
                             ByRef GaugeID As Integer,
                             ByRef ProbeNo As Integer) As Object


    ''' <summary>
    ''' The parameter list matches GetCardReadProperties field for field, from the ID through
    ''' TimeStamp, with the same types. The variables filled here can be passed straight to
    ''' SetCardReadProperties.
    ''' </summary>
    Public Declare Function GetNextCardReadEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef CardReadID As Integer,
                                   ByRef Number As Integer,
                                   ByRef Name As String,
                                   ByRef PumpID As Integer,
                                   ByRef Type As Integer,
                                   ByRef ParentID As Integer,
                                   ByRef Tag As Integer,
                                   ByRef TimeStamp As Date) As Object

    ''' <summary>
    ''' The eighteen parameters match GetLogEventProperties and SetLogEventProperties one for one,
    ''' starting with LogEventID in the ID position. A record received here can be written back
    ''' through SetLogEventProperties without reordering.
    ''' </summary>
    Public Declare Function GetNextLogEventEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef LogEventID As Integer,
                                   ByRef DeviceType As Integer,
                                   ByRef DeviceID As Integer,
                                   ByRef DeviceNumber As Integer,
                                   ByRef DeviceName As String,
                                   ByRef EventLevel As Integer,
                                   ByRef EventType As Integer,
                                   ByRef EventDesc As String,
                                   ByRef GeneratedDT As Date,
                                   ByRef ClearedDT As Date,
                                   ByRef ClearedBy As Integer,
                                   ByRef AckedBy As Integer,
                                   ByRef Volume As Double,
                                   ByRef Value As Double,
                                   ByRef ProductVolume As Double,
                                   ByRef ProductLevel As Double,
                                   ByRef WaterLevel As Double,
                                   ByRef Temperature As Double) As Object

    ''' <summary>
    ''' Four identifiers only, pump and hose by ID and by number, with no volume, value or price
    ''' fields.
    ''' </summary>
    Public Declare Function GetNextZeroDeliveryEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef PumpID As Integer,
                                   ByRef PumpNumber As Integer,
                                   ByRef HoseID As Integer,
                                   ByRef HoseNumber As Integer) As Object

    'Pump retrieval functions <start>
    Public Declare Function GetPumpsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ''' <summary>
    ''' Number is the lookup key and ID receives the result. Both are ByRef, so the key must also be
    ''' held in a variable, not passed as a literal.
    ''' </summary>
    Public Declare Function GetPumpByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is ByRef String and is sent with the ANSI default of Declare. A name with characters
    ''' outside the system code page may not match.
    ''' </summary>
    Public Declare Function GetPumpByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index is the position and ID the result. GetPumpsCount gives the count that bounds the loop;
    ''' whether the first index is 0 or 1 is not fixed by these declarations.
    ''' </summary>
    Public Declare Function GetPumpByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ' <summary>
    ' Gets the pump properties.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <param name="Number">The number.</param>
    ' <param name="Name">The name.</param>
    ' <param name="PhysicalNumber">The physical number.</param>
    ' <param name="Side">The side.</param>
    ' <param name="Address">The address.</param>
    ' <param name="PriceLevel1">The price level1.</param>
    ' <param name="PriceLevel2">The price level2.</param>
    ' <param name="PriceDspFormat">The price DSP format.</param>
    ' <param name="VolumeDspFormat">The volume DSP format.</param>
    ' <param name="ValueDspFormat">The value DSP format.</param>
    ' <param name="Type">The type.</param>
    ' <param name="PortID">The port ID.</param>
    ' <param name="AttendantID">The attendant ID.</param>
    ' <param name="AuthMode">The authentication mode.</param>
    ' <param name="StackMode">The stack mode.</param>
    ' <param name="PrepayAllowed">The prepay allowed flag.</param>
    ' <param name="PreauthAllowed">The preauth allowed flag</param>
    ' <returns></returns>
    Public Declare Function GetPumpProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef Name As String,
                                     ByRef PhysicalNumber As Integer,
                                     ByRef Side As Integer,
                                     ByRef Address As Integer,
                                     ByRef PriceLevel1 As Integer,
                                     ByRef PriceLevel2 As Integer,
                                     ByRef PriceDspFormat As Integer,
                                     ByRef VolumeDspFormat As Integer,
                                     ByRef ValueDspFormat As Integer,
                                     ByRef Type As Integer,
                                     ByRef PortID As Integer,
                                     ByRef AttendantID As Integer,
                                     ByRef AuthMode As Integer,
                                     ByRef StackMode As Integer,
                                     ByRef PrepayAllowed As Integer,
                                     ByRef PreauthAllowed As Integer) As Object


    ''' <summary>
    ''' GetPumpProperties' eighteen positions are followed by SlotZigBeeID, MuxSlotZigBeeID,
    ''' PriceControl and HasPreset, 22 in all. Name is typed Integer here, whereas GetPumpProperties
    ''' declares it String, so the two calls need different variables in that position. The whole
    ''' list is identical to SetPumpPropertiesEx below, which allows read, change, write back with
    ''' the same variables.
    ''' </summary>
    Public Declare Function GetPumpPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef Name As Integer,
                                    ByRef PhysicalNumber As Integer,
                                    ByRef Side As Integer,
                                    ByRef Address As Integer,
                                    ByRef PriceLevel1 As Integer,
                                    ByRef PriceLevel2 As Integer,
                                    ByRef PriceDspFormat As Integer,
                                    ByRef VolumeDspFormat As Integer,
                                    ByRef ValueDspFormat As Integer,
                                    ByRef Type As Integer,
                                    ByRef PortID As Integer,
                                    ByRef AttendantID As Integer,
                                    ByRef AuthMode As Integer,
                                    ByRef StackMode As Integer,
                                    ByRef PrepayAllowed As Integer,
                                    ByRef PreauthAllowed As Integer,
                                    ByRef SlotZigBeeID As Integer,
                                    ByRef MuxSlotZigBeeID As Integer,
                                    ByRef PriceControl As Integer,
                                    ByRef HasPreset As Integer) As Object
    ' <summary>
    ' Sets the pump properties.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <param name="Number">The number.</param>
    ' <param name="Name">The name.</param>
    ' <param name="PhysicalNumber">The physical number.</param>
    ' <param name="Side">The side.</param>
    ' <param name="Address">The address.</param>
    ' <param name="PriceLevel1">The price level1.</param>
    ' <param name="PriceLevel2">The price level2.</param>
    ' <param name="PriceDspFormat">The price DSP format.</param>
    ' <param name="VolumeDspFormat">The volume DSP format.</param>
    ' <param name="ValueDspFormat">The value DSP format.</param>
    ' <param name="Type">The type.</param>
    ' <param name="PortID">The port ID.</param>
    ' <param name="AttendantID">The attendant ID.</param>
    ' <param name="AuthMode">The authentication mode.</param>
    ' <param name="StackMode">The stack mode.</param>
    ' <param name="PrepayAllowed">The prepay allowed flag.</param>
    ' <param name="PreauthAllowed">The preauth allowed flag.</param>
    ' <returns></returns>
    ' <remarks>Set the information of a pump using the  variable ID of the pump to be modified</remarks>
    Public Declare Function SetPumpProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                                   ByRef Number As Integer,
                                                                                   ByRef Name As Integer,
                                                                                   ByRef PhysicalNumber As Integer,
                                                                                   ByRef Side As Integer,
                                                                                   ByRef Address As Integer,
                                                                                   ByRef PriceLevel1 As Integer,
                                                                                   ByRef PriceLevel2 As Integer,
                                                                                   ByRef PriceDspFormat As Integer,
                                                                                   ByRef VolumeDspFormat As Integer,
                                                                                   ByRef ValueDspFormat As Integer,
                                                                                   ByRef Type As Integer,
                                                                                   ByRef PortID As Integer,
                                                                                   ByRef AttendantID As Integer,
                                                                                   ByRef AuthMode As Integer,
                                                                                   ByRef StackMode As Integer,
                                                                                   ByRef PrepayAllowed As Integer,
                                                                                   ByRef PreauthAllowed As Integer) As Object

    ''' <summary>
    ''' Parameter for parameter the same as GetPumpPropertiesEx. A safe update reads all 22 values
    ''' with that call, changes only the wanted variable, and passes the full set back here, so that
    ''' unchanged fields keep their values.
    ''' </summary>
    Public Declare Function SetPumpPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef Name As Integer,
                                     ByRef PhysicalNumber As Integer,
                                     ByRef Side As Integer,
                                     ByRef Address As Integer,
                                     ByRef PriceLevel1 As Integer,
                                     ByRef PriceLevel2 As Integer,
                                     ByRef PriceDspFormat As Integer,
                                     ByRef VolumeDspFormat As Integer,
                                     ByRef ValueDspFormat As Integer,
                                     ByRef Type As Integer,
                                     ByRef PortID As Integer,
                                     ByRef AttendantID As Integer,
                                     ByRef AuthMode As Integer,
                                     ByRef StackMode As Integer,
                                     ByRef PrepayAllowed As Integer,
                                     ByRef PreauthAllowed As Integer,
                                     ByRef SlotZigBeeID As Integer,
                                     ByRef MuxSlotZigBeeID As Integer,
                                     ByRef PriceControl As Integer,
                                     ByRef HasPreset As Integer) As Object

    ''' <summary>
    ''' Takes only the pump ID. IDs held elsewhere, such as those from GetPumpByNumber or
    ''' GetPumpHoseByNumber, refer to something that no longer exists once this succeeds.
    ''' </summary>
    Public Declare Function DeletePump Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    'Pump retrieval functions <end>

    'Pump Hose retrieval functions
    Public Declare Function GetPumpHosesCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Count As Integer) As Object


    ''' <summary>
    ''' The first ID is the pump, Number the hose number on that pump, and HoseID receives the
    ''' hose's own ID. That hose ID is what the hose-level calls such as GetHoseProperties take.
    ''' GetPumpHosesCount, declared just above, gives how many hose numbers the pump has.
    ''' </summary>
    Public Declare Function GetPumpHoseByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef HoseID As Integer) As Object


    'Pump status retrieval functions <start>
    Public Declare Function GetPumpStatus Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                 ByRef Status As Integer,
                                 ByRef ReservedFor As Integer,
                                 ByRef ReservedBy As Integer,
                                 ByRef HoseID As Integer,
                                 ByRef HoseNumber As Integer,
                                 ByRef GradeID As Integer,
                ByRef GradeName As String, ByRef ShortGradeName As String,
                                 ByRef PriceLevel As Integer,
                                 ByRef Price As Double,
                                 ByRef Volume As Double,
                                ByRef Value As Double,
                                ByRef StackSize As Integer) As Object

    ''' <summary>
    ''' Compared with GetPumpStatus, this adds PumpNumber, PumpName and PhysicalNumber straight
    ''' after ID, inserts HosePhysicalNumber and GradeNumber, and appends Tag and the attendant and
    ''' card-client fields. StackSize is typed Double here, unlike the Integer in GetPumpStatus, so
    ''' the receiving variable must be a Double.
    ''' </summary>
    Public Declare Function GetPumpStatusEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef PumpNumber As Integer,
                                  ByRef PumpName As String,
                                  ByRef PhysicalNumber As Integer,
                                  ByRef Status As Integer,
                                  ByRef ReservedFor As Integer,
                                  ByRef ReservedBy As Integer,
                                  ByRef HoseID As Integer,
                                  ByRef HoseNumber As Integer,
                                  ByRef HosePhysicalNumber As Integer,
                                  ByRef GradeID As Integer,
                                  ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef ShortGradeName As String,
                                  ByRef PriceLevel As Integer,
                                  ByRef Price As Double,
                                  ByRef Volume As Double,
                                  ByRef Value As Double,
                                  ByRef StackSize As Double,
                                  ByRef Tag As Integer,
                                  ByRef AttendantID As Integer,
                                  ByRef AttendantNumber As Integer,
                                  ByRef AttendantName As String,
                                  ByRef AttendantTag As Integer,
                                  ByRef CardClientID As Integer,
                                  ByRef CardClientNumber As Integer,
                                  ByRef CardClientName As String,
                                  ByRef CardClientTag As Integer) As Object

    ''' <summary>
    ''' Same order as GetPumpStatusEx, with StackSize as an Integer and CurFlowRate and PeakFlowRate
    ''' appended as Doubles.
    ''' </summary>
    Public Declare Function GetPumpStatusEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef PumpNumber As Integer,
                                  ByRef PumpName As String,
                                  ByRef PhysicalNumber As Integer,
                                  ByRef Status As Integer,
                                  ByRef ReservedFor As Integer,
                                  ByRef ReservedBy As Integer,
                                  ByRef HoseID As Integer,
                                  ByRefHoseNumber As Integer,
                                  ByRef HosePhysicalNumber As Integer,
                                  ByRef GradeID As Integer,
                                   ByRef GradeNumber As Integer,
                                   ByRef GradeName As String, ByRef ShortGradeName As String,
                                   ByRef PriceLevel As Integer,
                                   ByRef Price As Double,
                                   ByRef Volume As Double,
                                   ByRef Value As Double,
                                   ByRef StackSize As Integer,
                                   ByRef Tag As Integer,
                                   ByRef AttendantID As Integer,
                                   ByRef AttendantNumber As Integer,
                                   ByRef AttendantName As String,
                                   ByRef AttendantTag As Integer,
                                   ByRef CardClientID As Integer,
                                   ByRef CardClientNumber As Integer,
                                   ByRef CardClientName As String,
                                   ByRef CardClientTag As Integer,
                                   ByRef CurFlowRate As Double,
                                  ByRef PeakFlowRate As Double) As Object

    'Pump status retrieval functions <end>


    Public Declare Function PumpStateString Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef State As Integer) As String

    ''' <summary>
    ''' Takes the pump ID alone. It is the counterpart of DisablePump just below, which has the same
    ''' single-argument shape.
    ''' </summary>
    Public Declare Function EnablePump Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same single ByRef ID as EnablePump. Whether the pump is currently enabled is not reported
    ''' back by this call.
    ''' </summary>
    Public Declare Function DisablePump Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Level is an Integer, like the PriceLevel1 and PriceLevel2 values in the pump property calls
    ''' and the Level argument of SetGradePrice.
    ''' </summary>
    Public Declare Function SetPumpDefaultPriceLevel Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Level As Integer) As Object


    ''' <summary>
    ''' Density comes back as a Double through ByRef for the given ID.
    ''' </summary>
    Public Declare Function GetDensity Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Density As Double) As Object

    ''' <summary>
    ''' The ten values after ID form five Pitch and Duration pairs, taken strictly in positional
    ''' order: Pitch1 then Duration1, through Pitch5 and Duration5. Swapping a pitch and a duration
    ''' variable still compiles, because all are Integers.
    ''' </summary>
    Public Declare Function ScheduleBeep Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Pitch1 As Integer,
                                    ByRef Duration1 As Integer,
                                    ByRef Pitch2 As Integer,
                                    ByRef Duration2 As Integer,
                                    ByRef Pitch3 As Integer,
                                    ByRef Duration3 As Integer,
                                    ByRef Pitch4 As Integer,
                                    ByRef Duration4 As Integer,
                                    ByRef Pitch5 As Integer,
                                    ByRef Duration5 As Integer) As Object


    '1. Side is a value in the range 0..3 where 0 refers to all sides and 1..3 are the actual sides. If
    '   the UVE has less sides Or If the condition Is Not met a EZ_INVALID_ARGUMENT_ERR Is returned.
    '2. PeriodMs Is expressed in milliseconds.

    Public Declare Function FlashLEDS Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                               ByRef Side As Integer,
                               ByRef PeriodMs As Integer,
                               ByRef Cycles As Integer) As Object

    ''' <summary>
    ''' Takes only the pump ID. It is the first of three calls sharing the Prepay prefix;
    ''' PrepayCancel and PrepayAuthorise take the same ID.
    ''' </summary>
    Public Declare Function PrepayReserve Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object


    ''' <summary>
    ''' Same single ByRef ID as PrepayReserve.
    ''' </summary>
    Public Declare Function PrepayCancel Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object


    ''' <summary>
    ''' After ID, the LimitType, Value, Hose and PriceLevel arguments are the same four, in the same
    ''' order and types, as in PreauthAuthorise, LoadPreset and TagAuthorise. A preset built once
    ''' can feed any of them.
    ''' </summary>
    Public Declare Function PrepayAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef LimitType As Integer,
                                   ByRef Value As Double,
                                   ByRef Hose As Integer,
                                   ByRef PriceLevel As Integer) As Object


    ''' <summary>
    ''' The Preauth calls repeat the Prepay shapes exactly: one ID for reserve and cancel, ID plus
    ''' the four preset values for authorise.
    ''' </summary>
    Public Declare Function PreauthReserve Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same single ByRef ID as PreauthReserve and PrepayCancel.
    ''' </summary>
    Public Declare Function PreauthCancel Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Identical in order and types to PrepayAuthorise.
    ''' </summary>
    Public Declare Function PreauthAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                               ByRef LimitType As Integer,
                                               ByRef Value As Double,
                                               ByRef Hose As Integer,
                                               ByRef PriceLevel As Integer) As Object

    ''' <summary>
    ''' ID, TermID and TermHash form the triple that also opens PaymentCancel and PaymentAuthorise,
    ''' so the same three variables identify the terminal across all three calls.
    ''' </summary>
    Public Declare Function PaymentReserve Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef TermID As Integer, ByRef TermHash As String) As Object

    ''' <summary>
    ''' The same ID, TermID and TermHash triple as PaymentReserve.
    ''' </summary>
    Public Declare Function PaymentCancel Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef TermID As Integer, ByRef TermHash As String) As Object

    ''' <summary>
    ''' Opens with the same ID, TermID and TermHash as PaymentReserve, then takes attendant and
    ''' card-client IDs and tags, authorisation, grade, price and preset settings, odometers and
    ''' four text fields, 22 in all. AuthType is a 16-bit Short here, so values outside -32768 to
    ''' 32767 raise OverflowException on conversion. Plate, ExtTransactionID and DriverID share
    ''' their names with fields of SetDeliveryExt.
    ''' </summary>
    Public Declare Function PaymentAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                ByRef TermID As Integer, ByRef TermHash As String,
                                ByRef AttendantID As Integer, ByRef AttendantTag As Integer,
                          ByRef CardClientID As Integer, ByRef CardClientTag As Integer,
                                ByRef AuthType As Short, ByRef ExtTag As Integer,
                                ByRef GradeType As Integer, ByRef PriceType As Integer, ByRef PriceLevel As Integer, ByRef Price As Double,
                                ByRef PresetType As Integer, ByRef Value As Double, ByRef Hose As Integer,
                                ByRef Odometer As Double,
                                ByRef Odometer2 As Double, ByRef Plate As String,
                                ByRef ExtTransactionID As String, ByRef DriverID As String, ByRef AuthorisationID As String) As Object



    ''' <summary>
    ''' Takes the pump ID and an AttendantID, both ByRef Integers, in that order. Swapping them
    ''' still compiles, because the two types match.
    ''' </summary>
    Public Declare Function AttendantAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef AttendantID As Integer) As Object

    ''' <summary>
    ''' The single-pump form, with only the ID. AllAuthorise further down takes no ID at all.
    ''' </summary>
    Public Declare Function Authorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same single ByRef ID as Authorise.
    ''' </summary>
    Public Declare Function CancelAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ' <summary>
    ' Temps the stop.
    ' </summary>
    ' <param name="ID">The identifier.</param>
    ' <returns></returns>
    Public Declare Function TempStop Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID, matching the per-pump form of AllReAuthorise.
    ''' </summary>
    Public Declare Function ReAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Takes only the ID, like the other per-pump commands around it.
    ''' </summary>
    Public Declare Function TerminateDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' ID followed by the same LimitType, Value, Hose and PriceLevel quartet as PrepayAuthorise.
    ''' LoadPresetWithPrice below appends a Price Double.
    ''' </summary>
    Public Declare Function LoadPreset Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                              ByRef LimitType As Integer,
                              ByRef Value As Double,
                              ByRef Hose As Integer,
                              ByRef PriceLevel As Integer) As Object

    ''' <summary>
    ''' LoadPreset's five parameters in the same order, with Price appended as a Double.
    ''' </summary>
    Public Declare Function LoadPresetWithPrice Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                       ByRef LimitType As Integer,
                                       ByRef Value As Double,
                                       ByRef Hose As Integer,
                                       ByRef PriceLevel As Integer,
                                       ByRef Price As Double) As Object


    '1. the tagged vehicle must be stationary in front of the Pump
    '2. on some Pumps the Pump must be first called via the function PumpCall() and then the vehicle must be authorised 
    '   within few seconds,
    '   otherwise the Authorise command is timed-out and rejected.
    Public Declare Function TagAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                 ByRef Tag As Integer,
                                 ByRef LimitType As Integer,
                                 ByRef Value As Double,
                                 ByRef Hose As Integer,
                                 ByRef PriceLevel As Integer) As Object

    ''' <summary>
    ''' Takes no arguments, so it cannot be limited to one pump from the caller's side. TempStop is
    ''' the declared form that takes a single ID.
    ''' </summary>
    Public Declare Function AllStop Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Parameterless, like AllStop. The ID-taking Authorise is the form for one pump.
    ''' </summary>
    Public Declare Function AllAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Parameterless counterpart of ReAuthorise.
    ''' </summary>
    Public Declare Function AllReAuthorise Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Parameterless, like the other All calls, so there is nothing here for selecting pumps.
    ''' </summary>
    Public Declare Function AllStopIfIdle Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Takes no arguments; the tank values themselves are not returned by this call.
    ''' </summary>
    Public Declare Function ReadAllTanks Lib "C:\Valor5\Ezetec\EZClient.dll" () As Object

    ''' <summary>
    ''' Three ByRef Strings come back: States, CurrentHoses and DeliveriesCount. Their layout is not
    ''' described by this declaration, and even DeliveriesCount arrives as text, not as an Integer.
    ''' </summary>
    Public Declare Function GetAllPumpStatuses Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef States As String,
                                                       ByRef CurrentHoses As String,
                                                       ByRef DeliveriesCount As String) As Object

    'Delivery retrieval functions
    'Count should be allocated before the call, use the VB makelong() function for this purpose
    Public Declare Function GetDeliveriesCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' Index in, delivery ID out. GetDeliveriesCount gives the count for the loop. It is a separate
    ''' pair from GetAllDeliveriesCount and GetAllDeliveryByOrdinal, so indices from one pair should
    ''' not be used with the other.
    ''' </summary>
    Public Declare Function GetDeliveryByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ' <summary>
    ' Gets the delivery properties.
    ' </summary>
    ' <param name="ID">The ID.</param>
    ' <param name="HoseID">The hose ID.</param>
    ' <param name="State">State of the delivery.</param>
    ' <param name="Type">The type of delivery</param>
    ' <param name="Volume">Volume imported.</param>
    ' <param name="PriceLevel">The price level.</param>
    ' <param name="Price">The price.</param>
    ' <param name="Value">The value.</param>
    ' <param name="Volume2">The volume2.</param>
    ' <param name="CompletedDT">The completed dt.</param>
    ' <param name="LockedBy">The locked by client.</param>
    ' <param name="ReservedBy">The reserved by client.</param>
    ' <param name="AttendantID">The attendant ID.</param>
    ' <param name="Age">The age of this delivery.</param>
    ' <returns></returns>
    Public Declare Function GetDeliveryProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef HoseID As Integer,
                                      ByRef State As Integer,
                                      ByRef Type As Integer,
                                      ByRef Volume As Double,
                                      ByRef PriceLevel As Integer,
                                      ByRef Price As Double,
                                      ByRef Value As Double,
                                      ByRef Volume2 As Double,
                                      ByRef CompletedDT As Date,
                                      ByRef LockedBy As Integer,
                                      ByRef ReservedBy As Integer,
                                      ByRef AttendantID As Integer,
                                      ByRef Age As Integer) As Object

    ''' <summary>
    ''' The first fourteen parameters repeat GetDeliveryProperties; ClearedDT, VolumeETot,
    ''' Volume2ETot and ValueETot are appended. The list is identical to SetDeliveryPropertiesEx, so
    ''' one set of variables serves for both reading and writing.
    ''' </summary>
    Public Declare Function GetDeliveryPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                   ByRef HoseID As Integer,
                                                                   ByRef State As Integer,
                                                                   ByRef Type As Integer,
                                                                   ByRef Volume As Double,
                                                                   ByRef PriceLevel As Integer,
                                                                   ByRef Price As Double,
                                                                   ByRef Value As Double,
                                                                   ByRef Volume2 As Double,
                                                                   ByRef CompletedDT As Date,
                                                                   ByRef LockedBy As Integer,
                                                                   ByRef ReservedBy As Integer,
                                                                   ByRef AttendantID As Integer,
                                                                   ByRef Age As Integer,
                                                                   ByRef ClearedDT As Date,
                                                                   ByRef VolumeETot As Double,
                                                                   ByRef Volume2ETot As Double,
                                                                   ByRef ValueETot As Double) As Object


    'The new version of this function contains: Tag and Duration
    Public Declare Function GetDeliveryPropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                      ByRef HoseID As Integer,
                                                                      ByRef State As Integer,
                                                                      ByRef Type As Integer,
                                                                      ByRef Volume As Double,
                                                                      ByRef PriceLevel As Integer,
                                                                      ByRef Price As Double,
                                                                      ByRef Value As Double,
                                                                      ByRef Volume2 As Double,
                                                                      ByRef CompletedDT As Date,
                                                                      ByRef LockedBy As Integer,
                                                                      ByRef ReservedBy As Integer,
                                                                      ByRef AttendantID As Integer,
                                                                      ByRef Age As Integer,
                                                                      ByRef ClearedDT As Date,
                                                                      ByRef OldVolumeETot As Double,
                                                                      ByRef OldVolume2ETot As Double,
                                                                      ByRef OldValueETot As Double,
                                                                      ByRef NewVolumeETot As Double,
                                                                      ByRef NewVolume2ETot As Double,
                                                                      ByRef NewValueETot As Double,
                                                                      ByRef Tag As Integer,
                                                                      ByRef Duration As Integer) As Object


    'The new version of this function contains: CardClientID
    Public Declare Function GetDeliveryPropertiesEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef HoseID As Integer,
                                     ByRef State As Integer,
                                     ByRef Type As Integer,
                                     ByRef Volume As Double,
                                     ByRef PriceLevel As Integer,
                                     ByRef Price As Double,
                                     ByRef Value As Double,
                                     ByRef Volume2 As Double,
                                     ByRef CompletedDT As Date,
                                     ByRef LockedBy As Integer,
                                     ByRef ReservedBy As Integer,
                                     ByRef AttendantID As Integer,
                                     ByRef Age As Integer,
                                     ByRef ClearedDT As Date,
                                     ByRef OldVolumeETot As Double,
                                     ByRef OldVolume2ETot As Double,
                                     ByRef OldValueETot As Double,
                                     ByRef NewVolumeETot As Double,
                                     ByRef NewVolume2ETot As Double,
                                     ByRef NewValueETot As Double,
                                     ByRef Tag As Integer,
                                     ByRef Duration As Integer,
                                     ByRef CardClientID As Integer) As Object

    'The new version of this function contains: PeakFlowRate
    Public Declare Function GetDeliveryPropertiesEx4 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef HoseID As Integer,
                                     ByRef State As Integer,
                                     ByRef Type As Integer,
                                     ByRef Volume As Double,
                                     ByRef PriceLevel As Integer,
                                     ByRef Price As Double,
                                     ByRef Value As Double,
                                     ByRef Volume2 As Double,
                                     ByRef CompletedDT As Date,
                                     ByRef LockedBy As Integer,
                                     ByRef ReservedBy As Integer,
                                     ByRef AttendantID As Integer,
                                     ByRef Age As Double,
                                     ByRef ClearedDT As Date,
                                     ByRef OldVolumeETot As Double,
                                     ByRef OldVolume2ETot As Double,
                                     ByRef OldValueETot As Double,
                                     ByRef NewVolumeETot As Double,
                                     ByRef NewVolume2ETot As Double,
                                     ByRef NewValueETot As Double,
                                     ByRef Tag As Integer,
                                     ByRef Duration As Integer,
                                     ByRef CardClientID As Integer,
                                     ByRef PeakFlowRate As Double) As Object

    ' <summary>
    ' Sets the delivery properties.
    ' </summary>
    ' <param name="ID">The ID.</param>
    ' <param name="HoseID">The HoseID.</param>
    ' <param name="State">The state of this delivery.</param>
    ' <param name="Type">The type.</param>
    ' <param name="Volume">The volume.</param>
    ' <param name="PriceLevel">The price level.</param>
    ' <param name="Price">The price.</param>
    ' <param name="Value">The value.</param>
    ' <param name="Volume2">The volume2.</param>
    ' <param name="CompletedDT">The completed dt.</param>
    ' <param name="LockedBy">The locked by client.</param>
    ' <param name="ReservedBy">The reserved by client.</param>
    ' <param name="AttendantID">This ID of the  attandant to which this delivery is routed</param>
    ' <param name="Age">The age.</param>
    ' <returns></returns>
    Public Declare Function SetDeliveryProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef HoseID As Integer,
                                      ByRef State As Integer,
                                      ByRef Type As Integer,
                                      ByRef Volume As Double,
                                      ByRef PriceLevel As Integer,
                                      ByRef Price As Double,
                                      ByRef Value As Double,
                                      ByRef Volume2 As Double,
                                      ByRef CompletedDT As Date,
                                      ByRef LockedBy As Integer,
                                      ByRef ReservedBy As Integer,
                                      ByRef AttendantID As Integer,
                                      ByRef Age As Integer) As Object


    'This new function works like "SetDeliveryProperties", with in addition the ClearedDT, VolumeETot and ValueETot parameters.
    Public Declare Function SetDeliveryPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                   ByRef HoseID As Integer,
                                                                   ByRef State As Integer,
                                                                   ByRef Type As Integer,
                                                                   ByRef Volume As Double,
                                                                   ByRef PriceLevel As Integer,
                                                                   ByRef Price As Double,
                                                                   ByRef Value As Double,
                                                                   ByRef Volume2 As Double,
                                                                   ByRef CompletedDT As Date,
                                                                   ByRef LockedBy As Integer,
                                                                   ByRef ReservedBy As Integer,
                                                                   ByRef AttendantID As Integer,
                                                                   ByRef Age As Integer,
                                                                   ByRef ClearedDT As Date,
                                                                   ByRef VolumeETot As Double,
                                                                   ByRef Volume2ETot As Double,
                                                                   ByRef ValueETot As Double) As Object

    ''' <summary>
    ''' The same 23 parameters, in the same order and types, as GetDeliveryPropertiesEx2. A
    ''' read-modify-write can use one set of variables for both calls.
    ''' </summary>
    Public Declare Function SetDeliveryPropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                      ByRef HoseID As Integer,
                                                                      ByRef State As Integer,
                                                                      ByRef Type As Integer,
                                                                      ByRef Volume As Double,
                                                                      ByRef PriceLevel As Integer,
                                                                      ByRef Price As Double,
                                                                      ByRef Value As Double,
                                                                      ByRef Volume2 As Double,
                                                                      ByRef CompletedDT As Date,
                                                                      ByRef LockedBy As Integer,
                                                                      ByRef ReservedBy As Integer,
                                                                      ByRef AttendantID As Integer,
                                                                      ByRef Age As Integer,
                                                                      ByRef ClearedDT As Date,
                                                                      ByRef OldVolumeETot As Double,
                                                                      ByRef OldVolume2ETot As Double,
                                                                      ByRef OldValueETot As Double,
                                                                      ByRef NewVolumeETot As Double,
                                                                      ByRef NewVolume2ETot As Double,
                                                                      ByRef NewValueETot As Double,
                                                                      ByRef Tag As Integer,
                                                                      ByRef Duration As Integer) As Object

    ''' <summary>
    ''' Identical to GetDeliveryPropertiesEx3, 24 parameters ending in CardClientID.
    ''' </summary>
    Public Declare Function SetDeliveryPropertiesEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef HoseID As Integer,
                                       ByRef State As Integer,
                                       ByRef Type As Integer,
                                       ByRef Volume As Double,
                                       ByRef PriceLevel As Integer,
                                       ByRef Price As Double,
                                       ByRef Value As Double,
                                       ByRef Volume2 As Double,
                                       ByRef CompletedDT As Date,
                                       ByRef LockedBy As Integer,
                                       ByRef ReservedBy As Integer,
                                       ByRef AttendantID As Integer,
                                       ByRef Age As Integer,
                                       ByRef ClearedDT As Date,
                                       ByRef OldVolumeETot As Double,
                                       ByRef OldVolume2ETot As Double,
                                       ByRef OldValueETot As Double,
                                       ByRef NewVolumeETot As Double,
                                       ByRef NewVolume2ETot As Double,
                                       ByRef NewValueETot As Double,
                                       ByRef Tag As Integer,
                                       ByRef Duration As Integer,
                                       ByRef CardClientID As Integer) As Object

    ''' <summary>
    ''' SetDeliveryPropertiesEx3's 24 parameters with PeakFlowRate appended. Age is an Integer here,
    ''' while GetDeliveryPropertiesEx4 declares it Double, so reading with one and writing with the
    ''' other needs a conversion for that field.
    ''' </summary>
    Public Declare Function SetDeliveryPropertiesEx4 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                      ByRef HoseID As Integer,
                                                                      ByRef State As Integer,
                                                                      ByRef Type As Integer,
                                                                      ByRef Volume As Double,
                                                                      ByRef PriceLevel As Integer,
                                                                      ByRef Price As Double,
                                                                      ByRef Value As Double,
                                                                      ByRef Volume2 As Double,
                                                                      ByRef CompletedDT As Date,
                                                                      ByRef LockedBy As Integer,
                                                                      ByRef ReservedBy As Integer,
                                                                      ByRef AttendantID As Integer,
                                                                      ByRef Age As Integer,
                                                                      ByRef ClearedDT As Date,
                                                                      ByRef OldVolumeETot As Double,
                                                                      ByRef OldVolume2ETot As Double,
                                                                      ByRef OldValueETot As Double,
                                                                      ByRef NewVolumeETot As Double,
                                                                      ByRef NewVolume2ETot As Double,
                                                                      ByRef NewValueETot As Double,
                                                                      ByRef Tag As Integer,
                                                                      ByRef Duration As Integer,
                                                                      ByRef CardClientID As Integer,
                                                                      ByRef PeakFlowRate As Double) As Object
    'DeliveryID parameter should be allocated before the call, 
    'use the VB makelong() function for this purpose
    Public Declare Function LockDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Takes the same single ID as LockDelivery above.
    ''' </summary>
    Public Declare Function UnlockDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Type follows the ID and is an Integer. It is the same pair of values that
    ''' GetNextDBClearDeliveryEvent later reports as DeliveryID and DeliveryType.
    ''' </summary>
    Public Declare Function ClearDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Type As Integer) As Object

    ''' <summary>
    ''' Same ID and Type arguments as ClearDelivery, in one call instead of LockDelivery followed by
    ''' ClearDelivery.
    ''' </summary>
    Public Declare Function LockAndClearDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Type As Integer) As Object

    ''' <summary>
    ''' Takes one ByRef ID.
    ''' </summary>
    Public Declare Function SetNextDeliveryID Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Pairs with GetDeliveriesCountNotLogged and GetDeliveryIDByOrdinalNotLogged below, which
    ''' share the NotLogged naming; AckDeliveryVolLog belongs to the NotVolLogged pair instead.
    ''' </summary>
    Public Declare Function AckDeliveryDBLog Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Ordinal in, pID out. The count that bounds Ordinal comes from GetDeliveriesCountNotLogged,
    ''' not from GetDeliveriesCount.
    ''' </summary>
    Public Declare Function GetDeliveryIDByOrdinalNotLogged Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Ordinal As Integer, ByRef pID As Integer) As Object

    ''' <summary>
    ''' pCount is a ByRef Integer and starts at 0 if the caller's variable was freshly declared.
    ''' </summary>
    Public Declare Function GetDeliveriesCountNotLogged Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef pCount As Integer) As Object

    ''' <summary>
    ''' Counterpart of AckDeliveryDBLog for the NotVolLogged pair of functions.
    ''' </summary>
    Public Declare Function AckDeliveryVolLog Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Ordinal in, pID out. It is bounded by GetDeliveriesCountNotVolLogged, just below.
    ''' </summary>
    Public Declare Function GetDeliveryIDByOrdinalNotVolLogged Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Ordinal As Integer, ByRef pID As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer, read before looping over GetDeliveryIDByOrdinalNotVolLogged.
    ''' </summary>
    Public Declare Function GetDeliveriesCountNotVolLogged Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' A separate count from GetDeliveriesCount. It bounds GetAllDeliveryByOrdinal only.
    ''' </summary>
    Public Declare Function GetAllDeliveriesCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' Index in, ID out. It pairs with GetAllDeliveriesCount.
    ''' </summary>
    Public Declare Function GetAllDeliveryByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ' <summary>
    ' Gets the delivery summary.
    ' </summary>
    ' <param name="ID">The ID.</param>
    ' <param name="HoseIDByRef">The hose ID by reference.</param>
    ' <param name="HoseNumber">The hose number.</param>
    ' <param name="HosePhysicalNumber">The hose physical number.</param>
    ' <param name="PumpID">The pump ID.</param>
    ' <param name="PumpNumber">The pump number.</param>
    ' <param name="PumpName">Name of the pump.</param>
    ' <param name="TankID">The tank ID.</param>
    ' <param name="TankNumber">The tank number.</param>
    ' <param name="TankName">Name of the tank.</param>
    ' <param name="GradeID">The grade ID.</param>
    ' <param name="GradeNumber">The grade number.</param>
    ' <param name="GradeName">Name of the grade.</param>
    ' <param name="GradeShortName">Short name of the grade.</param>
    ' <param name="GradeCode">The grade code.</param>
    ' <param name="State">The state.</param>
    ' <param name="Type">The type.</param>
    ' <param name="Volume">The volume.</param>
    ' <param name="PriceLevel">The price level.</param>
    ' <param name="Price">The price.</param>
    ' <param name="Value">The value.</param>
    ' <param name="Volume2">The volume2.</param>
    ' <param name="CompletedDT">The completed dt.</param>
    ' <param name="LockedBy">The locked by client.</param>
    ' <param name="ReservedBy">The reserved by client.</param>
    ' <param name="AttendantID">The attendant ID.</param>
    ' <param name="Age">The age.</param>
    ' <param name="ClearedDT">The cleared dt.</param>
    ' <param name="VolumeETot">The electronic volume.</param>
    ' <param name="Volume2ETot">The electronic volume2.</param>
    ' <param name="ValueETot">The electronic value.</param>
    ' <returns></returns>
    Public Declare Function GetDeliverySummary Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef HoseIDByRef As Integer,
                                      ByRef HoseNumber As Integer,
                                      ByRef HosePhysicalNumber As Integer,
                                      ByRef PumpID As Integer,
                                      ByRef PumpNumber As Integer,
                                      ByRef PumpName As String,
                                      ByRef TankID As Integer,
                                      ByRef TankNumber As Integer,
                                      ByRef TankName As String,
                                      ByRef GradeID As Integer,
                                      ByRef GradeNumber As Integer,
                                      ByRef GradeName As String, ByRef GradeShortName As String,
                                      ByRef GradeCode As String,
                                      ByRef State As Double,
                                      ByRef Type As Double,
                                      ByRef Volume As Double,
                                      ByRef PriceLevel As Double,
                                      ByRef Price As Double,
                                      ByRef Value As Double,
                                      ByRef Volume2 As Double,
                                      ByRef CompletedDT As Date,
                                      ByRef LockedBy As Double,
                                      ByRef ReservedBy As Integer,
                                      ByRef AttendantID As Integer,
                                      ByRef Age As Integer,
                                      ByRef ClearedDT As Date,
                                      ByRef VolumeETot As Double,
                                      ByRef Volume2ETot As Double,
                                      ByRef ValueETot As Double) As Object


    ''' <summary>
    ''' GetDeliverySummary's first 28 positions, up to ClearedDT, followed by the Old and New ETot
    ''' triples instead of the single triple, plus Tag and Duration, 36 in all. State, Type,
    ''' PriceLevel and LockedBy are Doubles in this list, so the receiving variables must be Doubles
    ''' too.
    ''' </summary>
    Public Declare Function GetDeliverySummaryEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                       ByRef HoseID As Integer,
                                       ByRef HoseNumber As Integer,
                                       ByRef HosePhysicalNumber As Integer,
                                       ByRef PumpID As Integer,
                                       ByRef PumpNumber As Integer,
                                       ByRef PumpName As String,
                                       ByRef TankID As Integer,
                                       ByRef TankNumber As Integer,
                                       ByRef TankName As String,
                                       ByRef GradeID As Integer,
                                       ByRef GradeNumber As Integer,
                                       ByRef GradeName As String, ByRef GradeShortName As String, ByRef GradeCode As String,
                                       ByRef State As Double,
                                       ByRef Type As Double,
                                       ByRef Volume As Double,
                                       ByRef PriceLevel As Double,
                                       ByRef Price As Double,
                                       ByRef Value As Double,
                                       ByRef Volume2 As Double,
                                       ByRef CompletedDT As Date,
                                       ByRef LockedBy As Double,
                                       ByRef ReservedBy As Integer,
                                       ByRef AttendantID As Integer,
                                       ByRef Age As Integer,
                                       ByRef ClearedDT As Date,
                                       ByRef OldVolumeETot As Double,
                                       ByRef OldVolume2ETot As Double,
                                       ByRef OldValueETot As Double,
                                       ByRef NewVolumeETot As Double,
                                       ByRef NewVolume2ETot As Double,
                                       ByRef NewValueETot As Double,
                                       ByRef Tag As Integer, ByRef Duration As Integer) As Object


    ''' <summary>
    ''' GetDeliverySummaryEx's 36 positions, with AttendantNumber, AttendantName, AttendantTag and
    ''' the four card-client fields appended, 43 in all.
    ''' </summary>
    Public Declare Function GetDeliverySummaryEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef HoseID As Integer,
                                   ByRef HoseNumber As Integer,
                                   ByRef HosePhysicalNumber As Integer,
                                   ByRef PumpID As Integer,
                                   ByRef PumpNumber As Integer,
                                   ByRef PumpName As String,
                                   ByRef TankID As Integer,
                                   ByRef TankNumber As Integer,
                                   ByRef TankName As String,
                                   ByRef GradeID As Integer,
                                   ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef GradeShortName As String,
                                   ByRef pGradeCode As String,
                                   ByRef State As Double,
                                   ByRef Type As Double,
                                   ByRef Volume As Double,
                                   ByRef PriceLevel As Double,
                                   ByRef Price As Double,
                                   ByRef Value As Double,
                                   ByRef Volume2 As Double,
                                   ByRef CompletedDT As Date,
                                   ByRef LockedBy As Double,
                                   ByRef ReservedBy As Integer,
                                   ByRef AttendantID As Integer,
                                   ByRef Age As Integer,
                                   ByRef ClearedDT As Date,
                                   ByRef OldVolumeETot As Double,
                                   ByRef OldVolume2ETot As Double,
                                   ByRef OldValueETot As Double,
                                   ByRef NewVolumeETot As Double,
                                   ByRef NewVolume2ETot As Double,
                                   ByRef NewValueETot As Double,
                                   ByRef Tag As Integer, ByRef Duration As Integer,
                                   ByRef AttendantNumber As Integer,
                                   ByRef AttendantName As String,
                                   ByRef AttendantTag As Integer,
                                   ByRef CardClientID As Integer,
                                   ByRef CardClientNumber As Integer,
                                   ByRef CardClientName As String,
                                   ByRef CardClientTag As Integer) As Object


    ''' <summary>
    ''' Same 43 parameters as GetDeliverySummaryEx2, with pPeakFlowRate appended as a Double.
    ''' </summary>
    Public Declare Function GetDeliverySummaryEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef HoseID As Integer,
                                   ByRef HoseNumber As Integer,
                                   ByRef HosePhysicalNumber As Integer,
                                   ByRef PumpID As Integer,
                                   ByRef PumpNumber As Integer,
                                   ByRef PumpName As String,
                                   ByRef TankID As Integer,
                                   ByRef TankNumber As Integer,
                                   ByRef TankName As String,
                                   ByRef GradeID As Integer,
                                   ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef GradeShortName As String,
                                   ByRef pGradeCode As String,
                                   ByRef State As Double,
                                   ByRef Type As Double,
                                   ByRef Volume As Double,
                                   ByRef PriceLevel As Double,
                                   ByRef Price As Double,
                                   ByRef Value As Double,
                                   ByRef Volume2 As Double,
                                   ByRef CompletedDT As Date,
                                   ByRef LockedBy As Double,
                                   ByRef ReservedBy As Integer,
                                   ByRef AttendantID As Integer,
                                   ByRef Age As Integer,
                                   ByRef ClearedDT As Date,
                                   ByRef OldVolumeETot As Double,
                                   ByRef OldVolume2ETot As Double,
                                   ByRef OldValueETot As Double,
                                   ByRef NewVolumeETot As Double,
                                   ByRef NewVolume2ETot As Double,
                                   ByRef NewValueETot As Double,
                                   ByRef Tag As Integer, ByRef Duration As Integer,
                                   ByRef AttendantNumber As Integer,
                                   ByRef AttendantName As String,
                                   ByRef AttendantTag As Integer,
                                   ByRef CardClientID As Integer,
                                   ByRef CardClientNumber As Integer,
                                   ByRef CardClientName As String,
                                   ByRef CardClientTag As Integer,
                                   ByRef pPeakFlowRate As Double) As Object

    ''' <summary>
    ''' ID, Plate, two Double odometers, ExtTransactionID, DriverID, AuthID and an Integer AuthType.
    ''' GetDeliveryExt below has the identical list, so values read there can be written back
    ''' unchanged.
    ''' </summary>
    Public Declare Function SetDeliveryExt Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Plate As String,
                                                        ByRef Odometer As Double, ByRef Odometer2 As Double,
                                                        ByRef ExtTransactionID As String,
                                                        ByRef DriverID As String,
                                                        ByRef AuthID As String, ByRef AuthType As Integer) As Object

    ''' <summary>
    ''' Identical to SetDeliveryExt. All string and number fields are ByRef, and the library fills
    ''' them for the given delivery ID.
    ''' </summary>
    Public Declare Function GetDeliveryExt Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Plate As String,
                                                        ByRef Odometer As Double,
                                                        ByRef Odometer2 As Double,
                                                        ByRef ExtTransactionID As String,
                                                        ByRef DriverID As String,
                                                        ByRef AuthID As String, ByRef AuthType As Integer) As Object

    'Pump delivery property functions
    Public Declare Function GetPumpDeliveryProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                 ByRef Index As Integer,
                                 ByRef DeliveryID As Integer,
                                 ByRef Type As Double,
                                 ByRef State As Double,
                                 ByRef HoseID As Integer,
                                 ByRef HoseNum As Double,
                                 ByRef GradeID As Integer,
                                 ByRef GradeName As String, ByRef ShortGradeName As String,
                                 ByRef PriceLevel As Integer,
                                 ByRef Price As Double,
                                 ByRef Volume As Double,
                                 ByRef Value As Double,
                                 ByRef LockedBy As Integer,
                                 ByRef ReservedBy As Integer,
                                 ByRef Age As Integer,
                                 ByRef CompletedDT As Date,
                                ByRef AttendantID As Integer) As Object

    ''' <summary>
    ''' ID names the pump and Index selects one of its deliveries; DeliveryID receives the selected
    ''' delivery's own ID. Compared with GetPumpDeliveryProperties, VolumeETot, Volume2ETot,
    ''' ValueETot and Tag are appended.
    ''' </summary>
    Public Declare Function GetPumpDeliveryPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef Index As Integer,
                                  ByRef DeliveryID As Integer,
                                  ByRef Type As Double,
                                  ByRef State As Double,
                                  ByRef HoseID As Integer,
                                  ByRef HoseNum As Double,
                                  ByRef GradeID As Integer,
                                  ByRef GradeName As String, ByRef ShortGradeName As String,
                                  ByRef PriceLevel As Integer,
                                  ByRef Price As Double,
                                  ByRef Volume As Double,
                                  ByRef Value As Double,
                                  ByRef LockedBy As Double,
                                  ByRef ReservedBy As Integer,
                                  ByRef Age As Integer,
                                  ByRef CompletedDT As Date,
                                  ByRef AttendantID As Integer,
                                   ByRef VolumeETot As Double,
                                   ByRef Volume2ETot As Double,
                                   ByRef ValueETot As Double,
                                   ByRef Tag As Integer) As Object

    ''' <summary>
    ''' Same leading nineteen positions as GetPumpDeliveryProperties, followed by the Old and New
    ''' ETot triples, Tag and Duration.
    ''' </summary>
    Public Declare Function GetPumpDeliveryPropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Index As Integer,
                                    ByRef DeliveryID As Integer,
                                    ByRef Type As Double,
                                    ByRef State As Double,
                                    ByRef HoseID As Integer,
                                    ByRef HoseNum As Double,
                                    ByRef GradeID As Integer,
                                    ByRef GradeName As String, ByRef ShortGradeName As String,
                                    ByRef PriceLevel As Double,
                                    ByRef Price As Double,
                                    ByRef Volume As Double,
                                    ByRef Value As Double,
                                    ByRef LockedBy As Integer,
                                    ByRef ReservedBy As Integer,
                                    ByRef Age As Integer,
                                    ByRef CompletedDT As Date,
                                    ByRef AttendantID As Integer,
                                    ByRef OldVolumeETot As Double,
                                    ByRef OldVolume2ETot As Double,
                                    ByRef OldValueETot As Double,
                                    ByRef NewVolumeETot As Double,
                                    ByRef NewVolume2ETot As Double,
                                    ByRef NewValueETot As Double,
                                    ByRef Tag As Integer,
                                    ByRef Duration As Integer) As Object

    ''' <summary>
    ''' GetPumpDeliveryPropertiesEx2's list with CardClientID appended.
    ''' </summary>
    Public Declare Function GetPumpDeliveryPropertiesEx3 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Index As Integer,
                                    ByRef DeliveryID As Integer,
                                    ByRef Type As Double,
                                    ByRef State As Double,
                                    ByRef HoseID As Integer,
                                    ByRef HoseNum As Double,
                                    ByRef GradeID As Integer,
                                    ByRef GradeName As String, ByRef ShortGradeName As String,
                                    ByRef PriceLevel As Double,
                                    ByRef Price As Double,
                                    ByRef Volume As Double,
                                    ByRef Value As Double,
                                    ByRef LockedBy As Integer,
                                    ByRef ReservedBy As Integer,
                                    ByRef Age As Integer,
                                    ByRef CompletedDT As Date,
                                    ByRef AttendantID As Integer,
                                    ByRef OldVolumeETot As Double,
                                    ByRef OldVolume2ETot As Double,
                                    ByRef OldValueETot As Double,
                                    ByRef NewVolumeETot As Double,
                                    ByRef NewVolume2ETot As Double,
                                    ByRef NewValueETot As Double,
                                    ByRef Tag As Integer,
                                    ByRef Duration As Integer,
                                    ByRef CardClientID As Integer) As Object

    ''' <summary>
    ''' GetPumpDeliveryPropertiesEx3's order with PeakFlowRate appended. Duration is typed Double
    ''' here, not Integer as in Ex2 and Ex3, so the receiving variable's type changes too.
    ''' </summary>
    Public Declare Function GetPumpDeliveryPropertiesEx4 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef Index As Integer,
                                  ByRef DeliveryID As Integer,
                                  ByRef Type As Double,
                                  ByRef State As Double,
                                  ByRef HoseID As Integer,
                                  ByRef HoseNum As Double,
                                  ByRef GradeID As Integer,
                                  ByRef GradeName As String, ByRef ShortGradeName As String,
                                  ByRef PriceLevel As Integer,
                                  ByRef Price As Double,
                                  ByRef Volume As Double,
                                  ByRef Value As Double,
                                  ByRef LockedBy As Integer,
                                  ByRef ReservedBy As Integer,
                                  ByRef Age As Integer,
                                   ByRef CompletedDT As Date,
                                   ByRef AttendantID As Integer,
                                    ByRef OldVolumeETot As Double,
                                    ByRef OldVolume2ETot As Double,
                                    ByRef OldValueETot As Double,
                                    ByRef NewVolumeETot As Double,
                                    ByRef NewVolume2ETot As Double,
                                    ByRef NewValueETot As Double,
                                    ByRef Tag As Integer,
                                    ByRef Duration As Double,
                                    ByRef CardClientID As Integer,
                                    ByRef PeakFlowRate As Double) As Object


    '<!summary>
    'TriggerLocked status
    'null = 0,
    'token = 1,
    'predefined = 2,
    'lockedDelivery = 3,
    'pendingLockedDelivery = 4
    '</summary>
    Public Declare Function ReserveTypestring Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Type As Integer) As Object

    ''' <summary>
    ''' Duration comes back as an Integer for the given ID. It is the same field the Ex2 and later
    ''' delivery property calls return alongside Tag.
    ''' </summary>
    Public Declare Function GetDuration Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Duration As Integer) As Object

    ''' <summary>
    ''' Takes only an ID, like the other single-argument pump commands.
    ''' </summary>
    Public Declare Function StackCurrentDelivery Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object


    '<!summary>
    'Delivery States
    'created =30;        delivery is created we are waiting for first EEPROM data
    'completed =31;		delivery is completed all data stored and verified
    'lastpaid =40;		not implemented yet
    'lastcompleted =41;	not implemented yet
    'reserved =50;
    'notreserved =51;	not implemented yet
    'deleted =60;		delivery is deleted and data freed (zero delivery)
    '</summary>
    Public Declare Function DeliveryStatestring Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef State As Integer) As Object

    ''' <summary>
    ''' Type goes in ByRef and the text comes back as Object. Use CStr, or a conversion to String,
    ''' before string operations, because the declared type is Object.
    ''' </summary>
    Public Declare Function DeliveryTypestring Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Type As Integer) As Object


    '<!
    '<!summary>
    'Count hoses
    '</summary>
    '!>
    Public Declare Function GetHosesCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ' <summary>
    ' Gets the hose by ordinal.
    ' </summary>
    ' <param name="Index">The index.</param>
    ' <param name="ID">The UDI.</param>
    ' <returns></returns>
    Public Declare Function GetHoseByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' The four meter readings, MtrTheoValue, MtrTheoVolume, MtrElecValue and MtrElecVolume, are
    ''' all Doubles in a fixed order. The list is identical to SetHoseProperties.
    ''' </summary>
    Public Declare Function GetHoseProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef PumpID As Integer,
                                     ByRef TankID As Integer,
                                     ByRef PhysicalNumber As Integer,
                                     ByRef MtrTheoValue As Double,
                                     ByRef MtrTheoVolume As Double,
                                     ByRef MtrElecValue As Double,
                                     ByRef MtrElecVolume As Double) As Object

    ''' <summary>
    ''' GetHoseProperties' nine parameters plus UVEAntenna as an Integer, matching
    ''' SetHosePropertiesEx exactly.
    ''' </summary>
    Public Declare Function GetHosePropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Number As Integer,
                                   ByRef PumpID As Integer,
                                   ByRef TankID As Integer,
                                   ByRef PhysicalNumber As Integer,
                                   ByRef MtrTheoValue As Double,
                                   ByRef MtrTheoVolume As Double,
                                   ByRef MtrElecValue As Double,
                                   ByRef MtrElecVolume As Double,
                                   ByRef UVEAntenna As Integer) As Object

    ''' <summary>
    ''' GetHosePropertiesEx's ten parameters plus Price1, Price2 and Enabled, matching
    ''' SetHosePropertiesEx2 exactly.
    ''' </summary>
    Public Declare Function GetHosePropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef PumpID As Integer,
                                    ByRef TankID As Integer,
                                    ByRef PhysicalNumber As Integer,
                                    ByRef MtrTheoValue As Double,
                                    ByRef MtrTheoVolume As Double,
                                    ByRef MtrElecValue As Double,
                                    ByRef MtrElecVolume As Double,
                                    ByRef UVEAntenna As Integer,
                                    ByRef Price1 As Double,
                                    ByRef Price2 As Double,
                                    ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' Same nine parameters as GetHoseProperties, so a read-modify-write can reuse the same
    ''' variables.
    ''' </summary>
    Public Declare Function SetHoseProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef PumpID As Integer,
                                     ByRef TankID As Integer,
                                     ByRef PhysicalNumber As Integer,
                                     ByRef MtrTheoValue As Double,
                                     ByRef MtrTheoVolume As Double,
                                     ByRef MtrElecValue As Double,
                                     ByRef MtrElecVolume As Double) As Object

    ''' <summary>
    ''' Same ten parameters as GetHosePropertiesEx.
    ''' </summary>
    Public Declare Function SetHosePropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Number As Integer,
                                   ByRef PumpID As Integer,
                                   ByRef TankID As Integer,
                                   ByRef PhysicalNumber As Integer,
                                   ByRef MtrTheoValue As Double,
                                   ByRef MtrTheoVolume As Double,
                                   ByRef MtrElecValue As Double,
                                   ByRef MtrElecVolume As Double,
                                   ByRef UVEAntenna As Integer) As Object

    ''' <summary>
    ''' Same thirteen parameters as GetHosePropertiesEx2. Enabled is an Integer, not a Boolean, so
    ''' the caller passes a number.
    ''' </summary>
    Public Declare Function SetHosePropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef PumpID As Integer,
                                     ByRef TankID As Integer,
                                     ByRef PhysicalNumber As Integer,
                                     ByRef MtrTheoValue As Double,
                                     ByRef MtrTheoVolume As Double,
                                     ByRef MtrElecValue As Double,
                                     ByRef MtrElecVolume As Double,
                                     ByRef UVEAntenna As Integer,
                                     ByRef Price1 As Double,
                                     ByRef Price2 As Double,
                                     ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' Takes the hose ID alone. IDs from GetPumpHoseByNumber or GetHoseByOrdinal that point to this
    ''' hose are no longer usable once it succeeds.
    ''' </summary>
    Public Declare Function DeleteHose Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same five parameters, in the same order and types, as SetHosePrices below, so the variables
    ''' filled here can be sent back after one price is changed.
    ''' </summary>
    Public Declare Function GetHosePrices Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                ByRef DurationType As Integer,
                                ByRef PriceType As Integer,
                                ByRef Price1 As Double,
                                ByRef Price2 As Double) As Object

    ''' <summary>
    ''' Hose number and physical number come before the pump, tank and grade identity and the four
    ''' meter Doubles. GradeID and GradeNumber are declared Double here, whereas GetHoseSummaryEx
    ''' declares them Integer.
    ''' </summary>
    Public Declare Function GetHoseSummary Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef Number As Integer,
                                  ByRef PhysicalNumber As Integer,
                                  ByRef PumpID As Integer,
                                  ByRef PumpNumber As Integer,
                                  ByRef PumpName As String,
                                  ByRef TankID As Integer,
                                  ByRef TankNumber As Integer,
                                  ByRef TankName As String,
                                  ByRef GradeID As Double,
                                  ByRef GradeNumber As Double,
                                  ByRef GradeName As String, ByRef GradeShortName As String,
                                  ByRef GradeCode As String,
                                  ByRef MtrTheoValue As Double,
                                  ByRef MtrTheoVolume As Double,
                                  ByRef MtrElecValue As Double,
                                  ByRef MtrElecVolume As Double) As Object

    ''' <summary>
    ''' Same order as GetHoseSummary, with Price1, Price2 and Enabled appended; Enabled is a Double
    ''' in this list.
    ''' </summary>
    Public Declare Function GetHoseSummaryEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Number As Integer,
                                   ByRef PhysicalNumber As Integer,
                                   ByRef PumpID As Integer,
                                   ByRef PumpNumber As Integer,
                                   ByRef PumpName As String,
                                   ByRef TankID As Integer,
                                   ByRef TankNumber As Integer,
                                   ByRef TankName As String,
                                   ByRef GradeID As Integer,
                                   ByRef GradeNumber As Integer,
                                   ByRef GradeName As String, ByRef GradeShortName As String,
                                   ByRef GradeCode As String,
                                   ByRef MtrTheoValue As Double,
                                   ByRef MtrTheoVolume As Double,
                                   ByRef MtrElecValue As Double,
                                   ByRef MtrElecVolume As Double,
                                   ByRef Price1 As Double,
                                   ByRef Price2 As Double,
                                   ByRef Enabled As Double) As Object

    ''' <summary>
    ''' ID, then Volume and Value as Doubles. Swapping the two still compiles, because the types
    ''' match.
    ''' </summary>
    Public Declare Function SetHoseETotals Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Volume As Double, ByRef Value As Double) As Object

    ' <summary>
    ' Sets the hose prices.
    ' </summary>
    ' <param name="id">The UDI.</param>
    ' <param name="DurationType">Type of the duration.</param>
    ' <param name="PriceType">Type of the price.</param>
    ' <param name="Price1">The price1.</param>
    ' <param name="Price2">The price2.</param>
    ' <returns></returns>
    Public Declare Function SetHosePrices Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef id As Integer,
                                ByRef DurationType As Integer,
                                ByRef PriceType As Integer,
                                ByRef Price1 As Double,
                                ByRef Price2 As Double) As Object

    ''' <summary>
    ''' The leading pLogon comes before the id and the rest of SetHosePrices' order. priceType is
    ''' declared Double here, unlike the Integer in SetHosePrices, so the argument type changes when
    ''' moving between the two.
    ''' </summary>
    Public Declare Function SetHosePricesMT Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef pLogon As Integer, ByRef id As Integer, ByRef durationType As Integer, ByRef priceType As Double, ByRef price1 As Double, ByRef price2 As Double) As Object

    '!
    '!summary>
    'Count grades
    '</summary>
    '!>
    Public Declare Function GetGradesCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' Number in, ID out, both ByRef Integers.
    ''' </summary>
    Public Declare Function GetGradeByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, the Declare default, with ID as the output.
    ''' </summary>
    Public Declare Function GetGradeByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out. It pairs with GetGradesCount just above for enumeration.
    ''' </summary>
    Public Declare Function GetGradeByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' ID, Number and three strings: Name, ShortName and Code. The list is identical to
    ''' SetGradeProperties.
    ''' </summary>
    Public Declare Function GetGradeProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String, ByRef ShortName As String,
                                      ByRef Code As String) As Object

    ''' <summary>
    ''' GetGradeProperties' five parameters plus Type, identical to SetGradePropertiesEx.
    ''' </summary>
    Public Declare Function GetGradePropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef Name As String, ByRef ShortName As String,
                                    ByRef Code As String,
                                    ByRef Type As Integer) As Object

    ''' <summary>
    ''' Same five parameters as GetGradeProperties.
    ''' </summary>
    Public Declare Function SetGradeProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                       ByRef Name As String, ByRef ShortName As String,
                                       ByRef Code As String) As Object

    ''' <summary>
    ''' Same six parameters as GetGradePropertiesEx.
    ''' </summary>
    Public Declare Function SetGradePropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef Name As String, ByRef ShortName As String,
                                    ByRef Code As String,
                                    ByRef Type As Integer) As Object

    ''' <summary>
    ''' Takes the grade ID alone.
    ''' </summary>
    Public Declare Function DeleteGrade Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' ID, price Level and a Double Price. GetGradePrice below has the same three, so a read and a
    ''' write can share variables.
    ''' </summary>
    Public Declare Function SetGradePrice Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Level As Integer, ByRef Price As Double) As Object

    ''' <summary>
    ''' Same order and types as SetGradePrice; here Price is the value the library writes back.
    ''' </summary>
    Public Declare Function GetGradePrice Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef Level As Integer, ByRef Price As Double) As Object

    ''' <summary>
    ''' Returns Integer rather than Object, so the result can be tested directly. Count is still
    ''' written through ByRef.
    ''' </summary>
    Public Declare Function GetTanksCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Integer

    ''' <summary>
    ''' Number in, ID out, like the other lookups by number.
    ''' </summary>
    Public Declare Function GetTankByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetTankByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object

    ''' <summary>
    ''' Index is ByVal, so a literal or an expression can be passed directly, and the library
    ''' receives the number itself. ID is still ByRef. The result is an Integer.
    ''' </summary>
    Public Declare Function GetTankByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByVal Index As Integer, ByRef ID As Integer) As Integer


    ' <summary>
    ' Sets the tank properties extended (properties and gauge data).
    ' </summary>
    ' <param name="ID">The identifier.</param>
    ' <param name="Number">The number.</param>
    ' <param name="Name">The name.</param>
    ' <param name="GradeID">The grade identifier.</param>
    ' <param name="Type">The type.</param>
    ' <param name="Capacity">The capacity.</param>
    ' <param name="Diameter">The diameter.</param>
    ' <param name="TheoVolume">The theo volume.</param>
    ' <param name="GaugeVolume">The gauge volume.</param>
    ' <param name="GaugeTCVolume">The gauge Tc volume.</param>
    ' <param name="GaugeUllage">The gauge ullage.</param>
    ' <param name="GaugeTemperature">The gauge temperature.</param>
    ' <param name="GaugeLevel">The gauge level.</param>
    ' <param name="GaugeWaterVolume">The gauge water volume.</param>
    ' <param name="GaugeWaterLevel">The gauge water level.</param>
    ' <param name="GaugeID">The gauge identifier.</param>
    ' <param name="ProbeNo">The probe no.</param>
    ' <param name="GaugeAlarmsMask">The gauge alarms mask.</param>
    ' <returns></returns>
    Public Declare Function SetTankPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                       ByRef Number As Integer, ByRef Name As String,
                                       ByRef GradeID As Integer,
                                       ByRef Type As Integer,
                                       ByRef Capacity As Double,
                                       ByRef Diameter As Double,
                                       ByRef TheoVolume As Double,
                                       ByRef GaugeVolume As Double,
                                       ByRef GaugeTCVolume As Double,
                                       ByRef GaugeUllage As Double,
                                       ByRef GaugeTemperature As Double,
                                       ByRef GaugeLevel As Double,
                                       ByRef GaugeWaterVolume As Double,
                                       ByRef GaugeWaterLevel As Double,
                                       ByRef GaugeID As Integer,
                                       ByRef ProbeNo As Integer, ByRef GaugeAlarmsMask As Integer) As Object

    ''' <summary>
    ''' Takes the tank ID alone.
    ''' </summary>
    Public Declare Function DeleteTank Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object


    ' <summary>
    ' Gets the tank summary ex.
    ' </summary>
    ' <param name="ID">The identifier.</param>
    ' <param name="Number">The number.</param>
    ' <param name="Name">The name.</param>
    ' <param name="GradeID">The grade identifier.</param>
    ' <param name="GradeNumber">The grade number.</param>
    ' <param name="GradeName">Name of the grade.</param>
    ' <param name="GradeShortName">Short name of the grade.</param>
    ' <param name="GradeCode">The grade code.</param>
    ' <param name="Type">The type.</param>
    ' <param name="Capacity">The capacity.</param>
    ' <param name="Diameter">The diameter.</param>
    ' <param name="TheoVolume">The theo volume.</param>
    ' <param name="GaugeVolume">The gauge volume.</param>
    ' <param name="GaugeTCVolume">The gauge Tc volume.</param>
    ' <param name="GaugeUllage">The gauge ullage.</param>
    ' <param name="GaugeTemperature">The gauge temperature.</param>
    ' <param name="GaugeLevel">The gauge level.</param>
    ' <param name="GaugeWaterVolume">The gauge water volume.</param>
    ' <param name="GaugeWaterLevel">The gauge water level.</param>
    ' <param name="GaugeID">The gauge identifier.</param>
    ' <param name="ProbeNo">The probe no.</param>
    ' <param name="State">The state.</param>
    ' <param name="GaugeAlarmsMask">The gauge alarms mask.</param>
    ' <returns></returns>
    Public Declare Function GetTankSummaryEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Number As Integer, ByRef Name As String,
                                   ByRef GradeID As Integer,
                                   ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef GradeShortName As String,
                                   ByRef GradeCode As String,
                                   ByRef Type As Integer,
                                   ByRef Capacity As Double,
                                   ByRef Diameter As Double,
                                   ByRef TheoVolume As Double,
                                   ByRef GaugeVolume As Double,
                                   ByRef GaugeTCVolume As Double,
                                   ByRef GaugeUllage As Double,
                                   ByRef GaugeTemperature As Double,
                                   ByRef GaugeLevel As Double,
                                   ByRef GaugeWaterVolume As Double,
                                   ByRef GaugeWaterLevel As Double,
                                   ByRef GaugeID As Integer,
                                   ByRef ProbeNo As Integer, ByRef State As Integer, ByRef GaugeAlarmsMask As Integer) As Object

    ''' <summary>
    ''' ID, then Number, Name, GradeID, Type, Capacity, Diameter, TheoVolume, seven gauge Doubles,
    ''' GaugeID and ProbeNo, 17 in all. The list is identical to SetTankProperties.
    ''' </summary>
    Public Declare Function GetTankProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef Number As Integer,
                                     ByRef Name As String,
                                     ByRef GradeID As Integer,
                                     ByRef Type As Integer,
                                     ByRef Capacity As Double,
                                     ByRef Diameter As Double,
                                     ByRef TheoVolume As Double,
                                     ByRef GaugeVolume As Double,
                                     ByRef GaugeTCVolume As Double,
                                     ByRef GaugeUllage As Double,
                                     ByRef GaugeTemperature As Double,
                                     ByRef GaugeLevel As Double,
                                     ByRef GaugeWaterVolume As Double,
                                     ByRef GaugeWaterLevel As Double,
                                     ByRef GaugeID As Integer,
                                     ByRef ProbeNo As Integer) As Object


    ''' <summary>
    ''' Differs from GetTankProperties beyond the added GaugeAlarmsMask. ID is ByVal, Name is
    ''' marshalled as a BSTR through MarshalAs, Type and ProbeNo are 16-bit Shorts, and the result
    ''' is Integer. Variables prepared for GetTankProperties cannot be reused unchanged for Type and
    ''' ProbeNo.
    ''' </summary>
    Public Declare Function GetTankPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByVal ID As Integer,
                               ByRef Number As Integer,
                                <MarshalAs(UnmanagedType.BStr)> ByRef Name As String,
                               ByRef GradeID As Integer,
                               ByRef Type As Short,
                               ByRef Capacity As Double,
                               ByRef Diameter As Double,
                               ByRef TheoVolume As Double,
                               ByRef GaugeVolume As Double,
                               ByRef GaugeTCVolume As Double,
                               ByRef GaugeUllage As Double,
                               ByRef GaugeTemperature As Double,
                               ByRef GaugeLevel As Double,
                               ByRef GaugeWaterVolume As Double,
                               ByRef GaugeWaterLevel As Double,
                               ByRef GaugeID As Integer,
                               ByRef ProbeNo As Short,
                               ByRef GaugeAlarmsMask As Integer) As Integer


    ''' <summary>
    ''' Same seventeen parameters as GetTankProperties.
    ''' </summary>
    Public Declare Function SetTankProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef GradeID As Integer,
                                      ByRef Type As Integer,
                                      ByRef Capacity As Double,
                                      ByRef Diameter As Double,
                                      ByRef TheoVolume As Double,
                                     ByRef GaugeVolume As Double,
                                     ByRef GaugeTCVolume As Double,
                                     ByRef GaugeUllage As Double,
                                     ByRef GaugeTemperature As Double,
                                     ByRef GaugeLevel As Double,
                                     ByRef GaugeWaterVolume As Double,
                                     ByRef GaugeWaterLevel As Double,
                                     ByRef GaugeID As Integer,
                                     ByRef ProbeNo As Integer) As Object

    ''' <summary>
    ''' Same order as GetTankSummaryEx up to ProbeNo; it ends there, without State and
    ''' GaugeAlarmsMask.
    ''' </summary>
    Public Declare Function GetTankSummary Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef Number As Integer, ByRef Name As String,
                                  ByRef GradeID As Integer,
                                  ByRef GradeNumber As Integer, ByRef GradeName As String, ByRef GradeShortName As String,
                                  ByRef GradeCode As String,
                                  ByRef Type As Integer,
                                  ByRef Capacity As Double,
                                  ByRef Diameter As Double,
                                  ByRef TheoVolume As Double,
                                  ByRef GaugeVolume As Double,
                                  ByRef GaugeTCVolume As Double,
                                  ByRef GaugeUllage As Double,
                                  ByRef GaugeTemperature As Double,
                                  ByRef GaugeLevel As Double,
                                  ByRef GaugeWaterVolume As Double,
                                  ByRef GaugeWaterLevel As Double,
                                  ByRef GaugeID As Integer,
                                  ByRef ProbeNo As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer; it bounds GetAttendantByOrdinal.
    ''' </summary>
    Public Declare Function GetAttendantsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object

    ''' <summary>
    ''' Number in, ID out.
    ''' </summary>
    Public Declare Function GetAttendantByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetAttendantByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out, paired with GetAttendantsCount.
    ''' </summary>
    Public Declare Function GetAttendantByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' ID and Number, then four strings: Name, ShortName, Password and Tag. Tag is a String here,
    ''' while the pump and delivery calls report AttendantTag as an Integer. The list is identical
    ''' to SetAttendantProperties.
    ''' </summary>
    Public Declare Function GetAttendantProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                       ByRef Number As Integer,
                                       ByRef Name As String, ByRef ShortName As String,
                                       ByRef Password As String, ByRef Tag As String) As Object

    ''' <summary>
    ''' GetAttendantProperties' six parameters plus two shift start and end pairs and Enabled, all
    ''' Integers. The list is identical to SetAttendantPropertiesEx.
    ''' </summary>
    Public Declare Function GetAttendantPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String, ByRef ShortName As String,
                                      ByRef Password As String, ByRef Tag As String,
                                      ByRef ShiftAStart As Integer, ByRef ShiftAEnd As Integer,
                                      ByRef ShiftBStart As Integer, ByRef ShiftBEnd As Integer,
                                      ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' Same six parameters as GetAttendantProperties.
    ''' </summary>
    Public Declare Function SetAttendantProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                       ByRef Number As Integer,
                                       ByRef Name As String, ByRef ShortName As String,
                                       ByRef Password As String, ByRef Tag As String) As Object

    ''' <summary>
    ''' Same eleven parameters as GetAttendantPropertiesEx.
    ''' </summary>
    Public Declare Function SetAttendantPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String, ByRef ShortName As String,
                                      ByRef Password As String, ByRef Tag As String,
                                      ByRef ShiftAStart As Integer, ByRef ShiftAEnd As Integer,
                                      ByRef ShiftBStart As Integer, ByRef ShiftBEnd As Integer,
                                      ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' Type and LoggedOn come back as Integers for the given attendant ID.
    ''' </summary>
    Public Declare Function GetAttendantState Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                  ByRef Type As Integer,
                                  ByRef LoggedOn As Integer) As Object

    ''' <summary>
    ''' Takes the attendant ID alone.
    ''' </summary>
    Public Declare Function DeleteAttendant Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' AttendantID first, then PumpID. GetNextAttendantLogonEvent reports the same pair in the same
    ''' order.
    ''' </summary>
    Public Declare Function AttendantLogon Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef PumpID As Integer) As Object

    ''' <summary>
    ''' Single ID, the same shape as GetNextAttendantLogoffEvent.
    ''' </summary>
    Public Declare Function AttendantLogoff Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer, used to bound GetCardClientByOrdinal.
    ''' </summary>
    Public Declare Function GetCardClientsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ''' <summary>
    ''' Number in, ID out.
    ''' </summary>
    Public Declare Function GetCardClientByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetCardClientByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out, paired with GetCardClientsCount.
    ''' </summary>
    Public Declare Function GetCardClientByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' ID, Number, Name, a String Tag and an Integer Enabled. The list is identical to
    ''' SetCardClientProperties.
    ''' </summary>
    Public Declare Function GetCardClientProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef Tag As String,
                                      ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' GetCardClientProperties' five parameters plus PriceLevel and Plate. The list is identical to
    ''' SetCardClientPropertiesEx.
    ''' </summary>
    Public Declare Function GetCardClientPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                    ByRef Number As Integer,
                                                                    ByRef Name As String,
                                                                    ByRef Tag As String,
                                                                    ByRef Enabled As Integer,
                                                                    ByRef PriceLevel As Integer,
                                                                    ByRef Plate As String) As Object


    ''' <summary>
    ''' GetCardClientPropertiesEx's seven positions plus grade type, card type, limit type, a Double
    ''' limit, entry type, a Date expiration and a parent ID. Except for the p prefixes on names,
    ''' the types and order match SetCardClientPropertiesEx2.
    ''' </summary>
    Public Declare Function GetCardClientPropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                    ByRef pNumber As Integer,
                                                                    ByRef pName As String,
                                                                    ByRef pTag As String,
                                                                    ByRef pEnabled As Integer,
                                                                    ByRef pPriceLevel As Integer,
                                                                    ByRef pPlate As String,
                                                                    ByRef pGradeType As Integer,
                                                                    ByRef pCardType As Integer,
                                                                    ByRef pLimitType As Integer,
                                                                    ByRef pLimit As Double,
                                                                    ByRef pEntryType As Integer,
                                                                    ByRef pExpirationDate As Date,
                                                                    ByRef pParentID As Integer) As Object

    ''' <summary>
    ''' Same five parameters as GetCardClientProperties.
    ''' </summary>
    Public Declare Function SetCardClientProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef Tag As String,
                                      ByRef Enabled As Integer) As Object

    ''' <summary>
    ''' Same seven parameters as GetCardClientPropertiesEx.
    ''' </summary>
    Public Declare Function SetCardClientPropertiesEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                    ByRef Number As Integer,
                                                                    ByRef Name As String,
                                                                    ByRef Tag As String,
                                                                    ByRef Enabled As Integer,
                                                                    ByRef PriceLevel As Integer,
                                                                    ByRef Plate As String) As Object

    ''' <summary>
    ''' Same fourteen types and order as GetCardClientPropertiesEx2. Limit is the only Double and
    ''' ExpirationDate the only Date.
    ''' </summary>
    Public Declare Function SetCardClientPropertiesEx2 Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                                                      ByRef Number As Integer,
                                                                      ByRef Name As String,
                                                                      ByRef Tag As String,
                                                                      ByRef Enabled As Integer,
                                                                      ByRef PriceLevel As Integer,
                                                                      ByRef Plate As String,
                                                                      ByRef GradeType As Integer,
                                                                      ByRef CardType As Integer,
                                                                      ByRef LimitType As Integer,
                                                                      ByRef Limit As Double,
                                                                      ByRef EntryType As Integer,
                                                                      ByRef ExpirationDate As Date,
                                                                      ByRef ParentID As Integer) As Object

    ''' <summary>
    ''' Takes the card client ID alone.
    ''' </summary>
    Public Declare Function DeleteCardClient Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer bounding GetCardReadByOrdinal.
    ''' </summary>
    Public Declare Function GetCardReadsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ''' <summary>
    ''' Number in, ID out.
    ''' </summary>
    Public Declare Function GetCardReadByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetCardReadByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out, paired with GetCardReadsCount.
    ''' </summary>
    Public Declare Function GetCardReadByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' The same eight fields, in the same order, as GetNextCardReadEvent and SetCardReadProperties.
    ''' </summary>
    Public Declare Function GetCardReadProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef PumpID As Integer,
                                      ByRef Type As Integer,
                                      ByRef ParentID As Integer,
                                      ByRef Tag As Integer,
                                      ByRef TimeStamp As Date) As Object

    ''' <summary>
    ''' Identical to GetCardReadProperties, so a record can be read, edited and written back through
    ''' the same variables.
    ''' </summary>
    Public Declare Function SetCardReadProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef PumpID As Integer,
                                      ByRef Type As Integer,
                                      ByRef ParentID As Integer,
                                      ByRef Tag As Integer,
                                      ByRef TimeStamp As Date) As Object

    ''' <summary>
    ''' Takes the card read ID alone.
    ''' </summary>
    Public Declare Function DeleteCardRead Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' The Tag string is the input. The library fills pTagType, pID, pName and pNumber, which tell
    ''' the caller what kind of record the tag matched and which one.
    ''' </summary>
    Public Declare Function GetCardType Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Tag As String,
                           ByRef pTagType As Integer,
                           ByRef pID As Integer,
                           ByRef pName As String,
                           ByRef pNumber As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer bounding GetZigBeeByOrdinal.
    ''' </summary>
    Public Declare Function GetZigBeeCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ''' <summary>
    ''' Number in, ID out.
    ''' </summary>
    Public Declare Function GetZigBeeByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetZigBeeByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out, paired with GetZigBeeCount.
    ''' </summary>
    Public Declare Function GetZigBeeByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' ID, Number, Name, DeviceType, SerialNumber, NodeIdentifier and PortID. The list is identical
    ''' to SetZigBeeProperties.
    ''' </summary>
    Public Declare Function GetZigBeeProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef DeviceType As Integer,
                                      ByRef SerialNumber As String,
                                      ByRef NodeIdentifier As String,
                                      ByRef PortID As Integer) As Object

    ''' <summary>
    ''' Same seven parameters as GetZigBeeProperties.
    ''' </summary>
    Public Declare Function SetZigBeeProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                      ByRef Number As Integer,
                                      ByRef Name As String,
                                      ByRef DeviceType As Integer,
                                      ByRef SerialNumber As String,
                                      ByRef NodeIdentifier As String,
                                      ByRef PortID As Integer) As Object

    ''' <summary>
    ''' Takes the ZigBee ID alone.
    ''' </summary>
    Public Declare Function DeleteZigBee Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Count is a ByRef Integer bounding GetSensorByOrdinal.
    ''' </summary>
    Public Declare Function GetSensorsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer) As Object


    ''' <summary>
    ''' Number in, ID out.
    ''' </summary>
    Public Declare Function GetSensorByNumber Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Number As Integer, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Name is sent as an ANSI string, with ID as the output.
    ''' </summary>
    Public Declare Function GetSensorByName Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Name As String, ByRef ID As Integer) As Object


    ''' <summary>
    ''' Index in, ID out, paired with GetSensorsCount.
    ''' </summary>
    Public Declare Function GetSensorByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer) As Object

    ''' <summary>
    ''' ID, Number, Name, PortID, Type, Address and SensorNo. The list is identical to
    ''' SetSensorProperties.
    ''' </summary>
    Public Declare Function GetSensorProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef Number As Integer,
                                    ByRef Name As String,
                                    ByRef PortID As Integer,
                                    ByRef Type As Integer,
                                    ByRef Address As Integer,
                                    ByRef SensorNo As Integer) As Object

    ''' <summary>
    ''' Same seven parameters as GetSensorProperties.
    ''' </summary>
    Public Declare Function SetSensorProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Number As Integer,
                                   ByRef Name As String,
                                   ByRef PortID As Integer,
                                   ByRef Type As Integer,
                                   ByRef Address As Integer,
                                   ByRef SensorNo As Integer) As Object

    ''' <summary>
    ''' ID, State and IsResponding, all Integers. GetSensorStatus below has the same three, in the
    ''' same order.
    ''' </summary>
    Public Declare Function SetSensorStatus Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef State As Integer,
                                   ByRef IsResponding As Integer) As Object

    ''' <summary>
    ''' Same shape as SetSensorStatus; both outputs are ByRef Integers.
    ''' </summary>
    Public Declare Function GetSensorStatus Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                   ByRef Stateref As Integer,
                                   ByRef IsResponding As Integer) As Object

    ''' <summary>
    ''' Takes the sensor ID alone.
    ''' </summary>
    Public Declare Function DeleteSensor Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object


    ' <summary>
    ' Gets the log event count.
    ' </summary>
    ' <param name="Count">The count.</param>
    ' <param name="DeviceType">Type of the device.</param>
    ' <param name="DeviceID">The device ID.</param>
    ' <param name="EventLevel">The event level.</param>
    ' <param name="EventType">Type of the event.</param>
    ' <param name="ClearedBy">The cleared by.</param>
    ' <param name="AckedBy">The acked by.</param>
    ' <returns></returns>
    Public Declare Function GetLogEventCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Count As Integer,
                                    ByRef DeviceType As Integer,
                                    ByRef DeviceID As Integer,
                                    ByRef EventLevel As Integer,
                                    ByRef EventType As Integer,
                                    ByRef ClearedBy As Integer,
                                    ByRef AckedBy As Integer) As Object

    ' <summary>
    ' Gets the log event by ordinal.
    ' </summary>
    ' <param name="Index">The index.</param>
    ' <param name="ID">The UDI.</param>
    ' <param name="DeviceType">Type of the device.</param>
    ' <param name="DeviceID">The device ID.</param>
    ' <param name="EventLevel">The event level.</param>
    ' <param name="EventType">Type of the event.</param>
    ' <param name="ClearedBy">The cleared by.</param>
    ' <param name="AckedBy">The acked by.</param>
    ' <returns></returns>
    Public Declare Function GetLogEventByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef ID As Integer,
                                       ByRef DeviceType As Integer,
                                       ByRef DeviceID As Integer,
                                       ByRef EventLevel As Integer,
                                       ByRef EventType As Integer,
                                       ByRef ClearedBy As Integer,
                                       ByRef AckedBy As Integer) As Object


    ' <summary>
    ' Gets the log event properties.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <param name="DeviceType">Type of the device.</param>
    ' <param name="DeviceID">The device ID.</param>
    ' <param name="DeviceNumber">The device number.</param>
    ' <param name="DeviceName">Name of the device.</param>
    ' <param name="EventLevel">The event level.</param>
    ' <param name="EventType">Type of the event.</param>
    ' <param name="EventDesc">The event desc.</param>
    ' <param name="GeneratedDT">The generated dt.</param>
    ' <param name="ClearedDT">The cleared dt.</param>
    ' <param name="ClearedBy">The cleared by.</param>
    ' <param name="AckedBy">The acked by.</param>
    ' <param name="Volume">The volume.</param>
    ' <param name="Value">The value.</param>
    ' <param name="ProductVolume">The product volume.</param>
    ' <param name="ProductLevel">The product level.</param>
    ' <param name="WaterLevel">The water level.</param>
    ' <param name="Temperature">The temperature.</param>
    ' <returns></returns>
    Public Declare Function GetLogEventProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                        ByRef DeviceType As Integer,
                                        ByRef DeviceID As Integer,
                                        ByRef DeviceNumber As Integer,
                                        ByRef DeviceName As String,
                                        ByRef EventLevel As Integer,
                                        ByRef EventType As Integer,
                                        ByRef EventDesc As String,
                                        ByRef GeneratedDT As Date,
                                        ByRef ClearedDT As Date,
                                        ByRef ClearedBy As Integer,
                                        ByRef AckedBy As Integer,
                                        ByRef Volume As Double,
                                        ByRef Value As Double,
                                        ByRef ProductVolume As Double,
                                        ByRef ProductLevel As Double,
                                        ByRef WaterLevel As Double,
                                        ByRef Temperature As Double) As Object

    ' <summary>
    ' Sets the log event properties.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <param name="DeviceType">Type of the device.</param>
    ' <param name="DeviceID">The device ID.</param>
    ' <param name="DeviceNumber">The device number.</param>
    ' <param name="DeviceName">Name of the device.</param>
    ' <param name="EventLevel">The event level.</param>
    ' <param name="EventType">Type of the event.</param>
    ' <param name="EventDesc">The event desc.</param>
    ' <param name="GeneratedDT">The generated dt.</param>
    ' <param name="ClearedDT">The cleared dt.</param>
    ' <param name="ClearedBy">The cleared by.</param>
    ' <param name="AckedBy">The acked by.</param>
    ' <param name="Volume">The volume.</param>
    ' <param name="Value">The value.</param>
    ' <param name="ProductVolume">The product volume.</param>
    ' <param name="ProductLevel">The product level.</param>
    ' <param name="WaterLevel">The water level.</param>
    ' <param name="Temperature">The temperature.</param>
    ' <returns></returns>
    Public Declare Function SetLogEventProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                        ByRef DeviceType As Integer,
                                        ByRef DeviceID As Integer,
                                        ByRef DeviceNumber As Integer,
                                        ByRef DeviceName As String,
                                        ByRef EventLevel As Integer,
                                        ByRef EventType As Integer,
                                        ByRef EventDesc As String,
                                        ByRef GeneratedDT As Date,
                                        ByRef ClearedDT As Date,
                                        ByRef ClearedBy As Integer,
                                        ByRef AckedBy As Integer,
                                        ByRef Volume As Double,
                                        ByRef Value As Double,
                                        ByRef ProductVolume As Double,
                                        ByRef ProductLevel As Double,
                                        ByRef WaterLevel As Double,
                                        ByRef Temperature As Double) As Object


    ' <summary>
    ' Deletes the log event.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <returns></returns>
    Public Declare Function DeleteLogEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ' <summary>
    ' Clears the log event.
    ' </summary>
    ' <param name="ID">The UDI.</param>
    ' <param name="ClientID">The client identifier.</param>
    ' <returns></returns>
    Public Declare Function ClearLogEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer, ByRef ClientID As Integer) As Object

    'acknowledge (ack) a LogEvent
    ' <summary>
    ' Acks the log event.
    ' </summary>
    ' <param name="ByRefID">The by reference ID.</param>
    ' <param name="ClientID">The client identifier.</param>
    ' <returns></returns>
    Public Declare Function AckLogEvent Lib "C:\Valor5\Ezetec\EZClient.dll" (ByVal ByRefID As Integer, ByRef ClientID As Integer) As Object


    ' <summary>
    ' Sets the type of the client.
    ' </summary>
    ' <param name="ClientKey">The client key.</param>
    ' <returns></returns>
    Public Declare Function SetClientType Lib "C:\Valor5\Ezetec\EZClient.dll" (ByVal ClientKey As Integer) As Integer


    ''' <summary>
    ''' Nineteen parameters, from product, pump, attendant and card-client IDs to five trailing text
    ''' and type fields. ClearedBy is an Integer here, while GetSaleItemProperties declares
    ''' pClearedBy As Long, a 64-bit type, so a round trip needs a conversion for that field.
    ''' </summary>
    Public Declare Function SetSaleItemProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                             ByRef ProductID As Integer,
                             ByRef PumpID As Integer,
                             ByRef AttendantID As Integer,
                             ByRef CardClientID As Integer,
                             ByRef PriceLevel As Integer,
                             ByRef Price As Double,
                             ByRef Quantity As Double,
                             ByRef AddedDT As Date,
                             ByRef ClearedDT As Date,
                             ByRef LockedBy As Integer,
                             ByRef ClearedBy As Integer,
                             ByRef LoggedDB As Integer,
                             ByRef LoggedVolumetric As Integer, ByRef Plate As String, ByRef DriverID As String, ByRef ExtTransactionID As String, ByRef AuthID As String, ByRef AuthType As Integer) As Object

    ''' <summary>
    ''' Takes the sale item ID alone.
    ''' </summary>
    Public Declare Function DeleteSaleItem Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same single ID as SaleItemUnlock, SaleItemClear and SaleItemLockAndClear. Unlike
    ''' ClearDelivery, none of these takes a Type.
    ''' </summary>
    Public Declare Function SaleItemLock Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID, the counterpart of SaleItemLock.
    ''' </summary>
    Public Declare Function SaleItemUnlock Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID. There is no Type argument, unlike ClearDelivery.
    ''' </summary>
    Public Declare Function SaleItemClear Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID, combining the lock and clear steps in one call.
    ''' </summary>
    Public Declare Function SaleItemLockAndClear Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID. It sits beside SaleItemAckVolLog, much like AckDeliveryDBLog and
    ''' AckDeliveryVolLog for deliveries.
    ''' </summary>
    Public Declare Function SaleItemAckDBLog Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Single ID, the volumetric-log counterpart of SaleItemAckDBLog.
    ''' </summary>
    Public Declare Function SaleItemAckVolLog Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer) As Object

    ''' <summary>
    ''' Same nineteen positions as SetSaleItemProperties, with p-prefixed names. pClearedBy is typed
    ''' Long, which is 64-bit in VB.NET, so its variable must be a Long.
    ''' </summary>
    Public Declare Function GetSaleItemProperties Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                    ByRef pProductID As Integer,
                                    ByRef pPumpID As Integer,
                                    ByRef pAttendantID As Integer,
                                    ByRef pCardClientID As Integer,
                                    ByRef pPriceLevel As Integer,
                                    ByRef pPrice As Double,
                                    ByRef pQuantity As Double,
                                    ByRef pAddedDT As Date,
                                    ByRef pClearedDT As Date,
                                    ByRef pLockedBy As Integer,
                                    ByRef pClearedBy As Long,
                                    ByRef pLoggedDB As Integer,
                                    ByRef pLoggedVolumetric As Integer, ByRef pPlate As String, ByRef pDriverID As String, ByRef pExtTransactionID As String, ByRef pAuthID As String, ByRef pAuthType As Integer) As Object

    ''' <summary>
    ''' pCount receives the result. The fourteen Integers after it, from ProductID to
    ''' LoggedVolumetric, are the same list that GetSaleItemByOrdinal takes after Index and pID, so
    ''' a matching set of values can be passed to both calls.
    ''' </summary>
    Public Declare Function GetSaleItemsCount Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef pCount As Integer,
                                       ByRef ProductID As Integer,
                                       ByRef ProductNumber As Integer,
                                       ByRef PumpID As Integer,
                                       ByRef PumpNumber As Integer,
                                       ByRef AttendantID As Integer,
                                       ByRef AttendantNumber As Integer,
                                       ByRef AttendantTag As Integer,
                                       ByRef CardClientID As Integer,
                                       ByRef CardClientNumber As Integer,
                                       ByRef CardClientTag As Integer,
                                       ByRef LockedBy As Integer,
                                       ByRef ClearedBy As Integer,
                                       ByRef LoggedDB As Integer,
                                       ByRef LoggedVolumetric As Integer) As Object

    ''' <summary>
    ''' Index and pID come first, followed by the same fourteen Integers as GetSaleItemsCount, in
    ''' the same order. Index is bounded by the count from that call.
    ''' </summary>
    Public Declare Function GetSaleItemByOrdinal Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef pID As Integer,
                                                               ByRef ProductID As Integer,
                                                               ByRef ProductNumber As Integer,
                                                               ByRef PumpID As Integer,
                                                               ByRef PumpNumber As Integer,
                                                               ByRef AttendantID As Integer,
                                                               ByRef AttendantNumber As Integer,
                                                               ByRef AttendantTag As Integer,
                                                               ByRef CardClientID As Integer,
                                                               ByRef CardClientNumber As Integer,
                                                               ByRef CardClientTag As Integer,
                                                               ByRef LockedBy As Integer,
                                                               ByRef ClearedBy As Integer,
                                                               ByRefLoggedDB As Integer,
                                                               ByRef LoggedVolumetric As Integer) As Object

    ''' <summary>
    ''' GetSaleItemsCount's fifteen parameters with StartDT and EndDT appended as Dates, the same
    ''' pair GetSaleItemByOrdinalEx ends with.
    ''' </summary>
    Public Declare Function GetSaleItemsCountEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef pCount As Integer,
                                        ByRef ProductID As Integer,
                                        ByRef ProductNumber As Integer,
                                        ByRef PumpID As Integer,
                                        ByRef PumpNumber As Integer,
                                        ByRef AttendantID As Integer,
                                        ByRef AttendantNumber As Integer,
                                        ByRef AttendantTag As Integer,
                                        ByRef CardClientID As Integer,
                                        ByRef CardClientNumber As Integer,
                                        ByRef CardClientTag As Integer,
                                        ByRef LockedBy As Integer,
                                        ByRef ClearedBy As Integer,
                                        ByRef LoggedDB As Integer,
                                        ByRef LoggedVolumetric As Integer,
                                        ByRef StartDT As Date,
                                        ByRef EndDT As Date) As Object

    ''' <summary>
    ''' GetSaleItemByOrdinal's parameters with StartDT and EndDT appended. The count used to bound
    ''' Index comes from GetSaleItemsCountEx.
    ''' </summary>
    Public Declare Function GetSaleItemByOrdinalEx Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef Index As Integer, ByRef pID As Integer,
                                                                 ByRef ProductID As Integer,
                                                                 ByRef ProductNumber As Integer,
                                                                 ByRef PumpID As Integer,
                                                                 ByRef PumpNumber As Integer,
                                                                 ByRef AttendantID As Integer,
                                                                 ByRef AttendantNumber As Integer,
                                                                 ByRef AttendantTag As Integer,
                                                                 ByRef CardClientID As Integer,
                                                                 ByRef CardClientNumber As Integer,
                                                                 ByRef CardClientTag As Integer,
                                                                 ByRef LockedBy As Integer,
                                                                 ByRef ClearedBy As Integer,
                                                                 ByRef LoggedDB As Integer,
                                                                 ByRef LoggedVolumetric As Integer,
                                                                 ByRef StartDT As Date,
                                                                 ByRef EndDT As Date) As Object

    ''' <summary>
    ''' Thirty-three parameters, starting with ID. It returns product, group and barcode details,
    ''' then pump, attendant and card-client identities with names and tags, then price, quantity,
    ''' the two dates, lock and clear owners, logging flags, and the trailing plate, driver,
    ''' transaction and authorisation fields. Each string and number is ByRef, so every slot needs
    ''' its own variable.
    ''' </summary>
    Public Declare Function GetSaleItemSummary Lib "C:\Valor5\Ezetec\EZClient.dll" (ByRef ID As Integer,
                                     ByRef pProductID As Integer,
                                     ByRef pProductNumber As Integer,
                                     ByRef pProductName As String,
                                     ByRef pProductTag As Integer,
                                     ByRef pProductGroup As Integer,
                                     ByRef pProductGroupName As String,
                                     ByRef pBarcode As String,
                                     ByRef pPumpID As Integer,
                                     ByRef pPumpNumber As Integer,
                                     ByRef pPumpName As String,
                                     ByRef pAttendantID As Integer,
                                     ByRef pAttendantNumber As Integer,
                                     ByRef pAttendantName As String,
                                     ByRef pAttendantTag As Integer,
                                     ByRef pCardClientID As Integer,
                                     ByRef pCardClientNumber As Integer,
                                     ByRef pCardClientName As String,
                                     ByRef pCardClientTag As Integer,
                                     ByRef pPriceLevel As Integer,
                                     ByRef pPrice As Double,
                                     ByRef pQuantity As Double,
                                     ByRef pAddedDT As Date,
                                     ByRef pClearedDT As Date,
                                     ByRef pLockedBy As Integer,
                                     ByRef pClearedBy As Integer,
                                     ByRef pLoggedDB As Integer,
                                     ByRef pLoggedVolumetric As Integer, ByRef pPlate As String, ByRef pDriverID As String, ByRef pExtTransactionID As String, ByRef pAuthID As String, ByRef pAuthType As Integer) As Object

End Class
