Imports System.Windows.Forms
Imports Devices.BaseObjects
Imports System.Threading.Thread
Imports System.DateTime

Namespace AVMatrixSwitch
	Partial Public Class Russound_CAV_6_6
        Inherits AVMatrixSwitchBase

        ''' <summary>
        ''' A CAV 6.6 with its default controller, zone and source counts.
        ''' </summary>
        Public Sub New(ByVal parent As BaseObject)
            ' Chains to the three-argument constructor with "CAV66 Matrix" as the Type and "CAV66"
            ' as the Name, and those two strings go on to the base class unchanged. VB only allows
            ' this call as the first statement. That constructor builds every template, the two
            ' string tables and the key-code map, and ends by calling CommonNew(). So CommonNew()
            ' has already finished before any of the assignments below run. It sees whatever the
            ' model, source, zone and controller properties held before this constructor body set
            ' them, not the default counts assigned here.
            Me.New(parent, "CAV66 Matrix", "CAV66")
            ' This model assignment is made only in this one-argument constructor, not in the
            ' three-argument one. An object created by calling the three-argument constructor
            ' directly therefore skips this line and the count assignments that follow. It is left
            ' with whatever values those properties had after CommonNew(). Like the counts below,
            ' except ZonesPerController, this property is set through an indexer argument of
            ' ChangedByEnum.Device. That argument is passed the same way for every indexed
            ' property in this constructor, so the assignments are consistent with each other in
            ' how they mark the change.
            Me.ManufacturerModel(ChangedByEnum.Device) = MatrixTypes.Russound_CAV_6_6

            ' The source count comes straight from DefaultNumberOfSources and does not depend on
            ' any of the zone or controller values set after it. Moving this line up or down among
            ' the four count assignments does not change the number it stores. Because it runs
            ' after CommonNew(), anything CommonNew() sized or built from NumberOfSources used the
            ' earlier value, not this default. A change that needs CommonNew() to see the default
            ' source count has to take that into account.
            Me.NumberOfSources(ChangedByEnum.Device) = DefaultNumberOfSources
            ' This is the only count here set as a plain property, with no ChangedByEnum argument.
            ' It takes DefaultNumberOfZonesPerController directly. The next line does not read
            ' ZonesPerController back. It multiplies the two default constants itself, so putting
            ' this assignment before or after it gives the same stored zone total. If this value
            ' were ever set from something other than the default, NumberOfZones would no longer
            ' equal NumberOfControllers times ZonesPerController unless the next line changed to
            ' match.
            Me.ZonesPerController = DefaultNumberOfZonesPerController
            ' The zone total is computed from the two default constants, not from the
            ' ZonesPerController and NumberOfControllers properties. For example, with 2 default
            ' controllers and 6 default zones per controller, this stores 2 × 6 = 12. That matches
            ' the product of the other two properties only because both draw on the same two
            ' defaults. Changing one of those assignments to use a different value without
            ' changing this product makes the three counts disagree. NumberOfZones is set here
            ' before NumberOfControllers, so at this moment the controller count still holds its
            ' earlier value.
            Me.NumberOfZones(ChangedByEnum.Device) = DefaultNumberOfControllers * DefaultNumberOfZonesPerController
            ' The controller count is set last, from the same DefaultNumberOfControllers constant
            ' that the zone total on the previous line was multiplied by. After this line,
            ' NumberOfZones equals NumberOfControllers times ZonesPerController. Editing
            ' DefaultNumberOfControllers keeps all three in step, because this line and the
            ' product above both read it. Replacing only this line with another value would leave
            ' the zone total based on the old controller count.
            Me.NumberOfControllers(ChangedByEnum.Device) = DefaultNumberOfControllers
        End Sub

        ''' <summary>
        ''' Builds every message template, the two string tables and the key-code map, then calls
        ''' CommonNew() last. Each template is a two-column Byte array with one row per message
        ''' byte. The first column is a byte value. The second column only ever holds &amp;HFF,
        ''' &amp;H00 or &amp;HF0. Every template starts with a &amp;HF0 row, and every one except
        ''' RNET_TUNER_BROADCAST_MSG ends with a &amp;HF7 row. Row order is byte order, so inserting
        ''' or removing a row moves every later byte of that message.
        ''' </summary>
        Public Sub New(ByVal parent As BaseObject, ByVal Type As String, ByVal Name As String)
            ' This call has to stay the first statement, because VB only allows a base constructor
            ' call there. The parent, Type and Name arguments go to the base class unchanged.
            MyBase.New(parent, Type, Name)

            ' ------------------------------------------------------------------------------
            'Initialize Templates
            ' ------------------------------------------------------------------------------
            RNET_KEYPAD_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H5, &HFF},
            {&H3, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H2, &HFF},
            {&H4, &HFF},
            {&H3, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template is 21 rows long, three fewer than RNET_KEYPAD_MSG's 24. Its second row
            ' has &HFF in the second column where RNET_KEYPAD_MSG has &H00. Its row 6 (counting
            ' from 0) holds &H71.
            RNET_KEYPAD_EVENT = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H71, &HFF},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template has the same 21-row length as RNET_KEYPAD_EVENT and
            ' RNET_REMOTECONTROL_MSG. It differs from RNET_KEYPAD_EVENT only in rows 6, 12, 13, 14
            ' and 16 (counting from 0): &H70 with &HF0, then &H55, &H1, &H3 and &H35. Editing
            ' those rows changes what sets this template apart from the other 21-row ones.
            RNET_DEVICE_RESTART_EVENT = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H70, &HF0},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H55, &HFF},
            {&H1, &HFF},
            {&H3, &HFF},
            {&H0, &HFF},
            {&H35, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template is 21 rows long. Its first column matches RNET_DEVICE_RESTART_EVENT in
            ' rows 0 to 11. Rows 1, 12, 13 and 16 (counting from 0) carry &H00 in the second
            ' column here, where RNET_DEVICE_RESTART_EVENT has &HFF.
            RNET_REMOTECONTROL_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H70, &HF0},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 0 - Request Zone Parameters
            RNET_ZONEPARAM_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H70, &HF0},
            {&H0, &HFF},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template is 23 rows long, like RNET_ALLONOFF_MSG and RNET_ZONEONOFF_MSG, and
            ' shares their rows 6 to 13 (&H7F, &H5, &H2, &H1, &H0, &H2, &H1, &H0). Here &H7D sits
            ' in row 2, while RNET_ZONEONOFF_MSG has it in row 3. So these templates cannot be
            ' told apart by value alone without looking at row position.
            RNET_PERIPHERAL_EVENT = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 1 - Request Zone Info
            RNET_ZONEINFO_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H70, &HF0},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H4, &HFF},
            {&H2, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H7, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&HC, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 2 - All Zone On Off
            RNET_ALLONOFF_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H7E, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&HCD, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 3 - Zone On/Off
            RNET_ZONEONOFF_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H7F, &HFF},
            {&H5, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&HDC, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H1, &HFF},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template is 24 rows long, the same as RNET_ZONEPARAM_MSG. Its last ten rows (14
            ' to 23, counting from 0) are identical to that template's. The two differ only in the
            ' rows above.
            RNET_SPECIALSTATUS_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H7F, &HFF},
            {&H0, &HFF},
            {&H3, &HFF},
            {&H4, &HFF},
            {&H4, &HFF},
            {&H0, &H0},
            {&H2, &HFF},
            {&H4, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' This template is the shortest, at 15 rows. Apart from the &HF0 and &HF7 end rows,
            ' only row 7 (counting from 0, value &H6) has &HFF in the second column. Every other
            ' row has &H00 there.
            RNET_LOCALRENDER_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H6, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 6 - Tuner Direct
            RNET_TUNER_DIRECT_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H70, &HF0},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 7 - Tuner Broadcast
            RNET_TUNER_BROADCAST_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H79, &HFF},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF}
            }
            ' 8 - Tuner Broadcast
            RNET_TUNER_BROADCAST2_MSG = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H79, &HFF},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 9 - Tuner Direct
            RNET_TUNER_DIRECT_MSG_P12 = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H70, &HF0},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 10 - Tuner Broadcast
            RNET_TUNER_BROADCAST_MSG_P12 = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H79, &HFF},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }
            ' 11 - Tuner Broadcast
            RNET_TUNER_BROADCAST2_MSG_P12 = New Byte(,) {
            {&HF0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H79, &HFF},
            {&H0, &HFF},
            {&H7D, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H2, &HFF},
            {&H1, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &HFF},
            {&H1, &HFF},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &HFF},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&H0, &H0},
            {&HF7, &HFF}
            }

            ' Unlike the templates above, this is a one-dimensional Byte array of 23 values with
            ' no second column. It cannot be passed where a Byte(,) template is expected. The &HFF
            ' values at positions 3, 14, 18 and 21 (counting from 0) are message bytes in their
            ' own right.
            RNET_TunerCMD = New Byte() {
                        &HF0, _
                                        &H0, _
                                        &H7D, _
                                        &HFF, _
                                        &H0, _
                                        &H0, _
                                        &H70, _
                                        &H5, _
                                        &H2, _
                                        &H1, _
                                        &H0, _
                                        &H2, _
                                        &H1, _
                                        &H0, _
                                        &HFF, _
                                        &H0, _
                                        &H70, _
                                        &H0, _
                                        &HFF, _
                                        &H0, _
                                        &H1, _
                                        &HFF, _
                                        &HF7}

            ' &H70 also appears as a literal in row 6 of several templates and at positions 6 and
            ' 16 of RNET_TunerCMD. Each occurrence is a separate literal, so changing this value
            ' leaves those bytes as they are.
            ExternalSourceKeypadID = &H70

            ' The property is created under the text "Keypad Type", with 0 and ReadWriteProperty
            ' passed to its constructor. Anything that finds this property by name depends on that
            ' exact string.
            KeypadType = New PropertyInteger(Me, "Keypad Type", 0, ReadWritePropertyEnum.ReadWriteProperty)


            ' The list starts empty on every construction. An ArrayList is untyped, so items read
            ' back from it come out as Object and need a cast.
            RNETMessageList = New ArrayList

            ' This is set to 0 here so the value is known before CommonNew() runs at the end of
            ' the constructor.
            _RootControllerID = 0

            ' This table holds 83 names, at indexes 0 to 82. "Source 1" to "Source 8" sit at 65 to
            ' 72, and "Custom 1" to "Custom 10" at 73 to 82. If a name is picked by position,
            ' inserting, removing or reordering an entry shifts every later index. This list is
            ' separate from MasterStringTable, and the spelling does not always match: "Custom 1"
            ' and "VCR 1" here are "Custom1" and "VCR1" there. So one table's text cannot be
            ' assumed to be found in the other.
            SourceNamesTable = New String() _
            {"AUX 1", _
            "AUX 2", _
            "AUX", _
            "Blues", _
            "Cable 1", _
            "Cable 2", _
            "Cable 3", _
            "Cable", _
            "CD Changer", _
            "CD Changer 1", _
            "CD Changer 2", _
            "CD Changer 3", _
            "CD Player", _
            "CD Player 1", _
            "CD Player 2", _
            "CD Player 3", _
            "Classical", _
            "Computer", _
            "Country", _
            "Dance Music", _
            "Digital Cable", _
            "DSS Receiver", _
            "DSS 1", _
            "DSS 2", _
            "DSS 3", _
            "DVD Changer", _
            "DVD Changer 1", _
            "DVD Changer 2", _
            "DVD Changer 3", _
            "DVD Player", _
            "DVD Player 1", _
            "DVD Player 2", _
            "DVD Player 3", _
            "Front Door", _
            "Internet Radio", _
            "Jazz", _
            "Laser Disk", _
            "Media Server", _
            "Mini Disk", _
            "Mood", _
            "Morning Music", _
            "MP3", _
            "Oldies", _
            "POP", _
            "Rear Door", _
            "Religious", _
            "ReplayTV", _
            "Rock", _
            "Satellite", _
            "Satellite 1", _
            "Satellite 2", _
            "Satellite 3", _
            "Special", _
            "Tape", _
            "Tape 1", _
            "tape 2", _
            "Tivo", _
            "Tuner 1", _
            "Tuner 2", _
            "Tuner 3", _
            "Tuner", _
            "TV", _
            "VCR", _
            "VCR 1", _
            "VCR 2", _
            "Source 1", _
            "Source 2", _
            "Source 3", _
            "Source 4", _
            "Source 5", _
            "Source 6", _
            "Source 7", _
            "Source 8", _
            "Custom 1", _
            "Custom 2", _
            "Custom 3", _
            "Custom 4", _
            "Custom 5", _
            "Custom 6", _
            "Custom 7", _
            "Custom 8", _
            "Custom 9", _
            "Custom 10"}


          ' Entry 0 is "Unassigned". Several entries differ only by letter case, for example
          ' "Power"/"POWER", "Source"/"SOURCE", "Volume"/"VOLUME", "Zone"/"ZONE" and "Auto
          ' Play"/"AUTO PLAY". A case-insensitive search therefore returns whichever of the pair
          ' comes first. The list is not in strict order either: "11" to "16" come before "2",
          ' "10" is near the end, and the room names and region entries follow the zone and custom
          ' entries. Sorting it or searching it as if sorted would change which index a string
          ' resolves to.
          MasterStringTable = New String() {"Unassigned", _
                                        "#", _
                                        "# OF SOURCES", _
                                        "0", _
                                        "1", _
                                        "11", _
                                        "12", _
                                        "13", _
                                        "14", _
                                        "15", _
                                        "16", _
                                        "2", _
                                        "3", _
                                        "4", _
                                        "5", _
                                        "6", _
                                        "7", _
                                        "70 MM", _
                                        "8", _
                                        "9", _
                                        "A/B", _
                                        "All Zones", _
                                        "AM/FM", _
                                        "Amber", _
                                        "Ambiance", _
                                        "Amp", _
                                        "ARE YOU SURE", _
                                        "AssignKeypadID", _
                                        "Audio", _
                                        "AudioSensing", _
                                        "Auto Play", _
                                        "AUTO PLAY", _
                                        "AUTO PLAY?", _
                                        "AUTO SETUP", _
                                        "Aux 1", _
                                        "Aux 2", _
                                        "Aux", _
                                        "BALANCE", _
                                        "Bargraph", _
                                        "BASIC SETUP", _
                                        "BASS", _
                                        "Bass -", _
                                        "Bass +", _
                                        "BackgndColor", _
                                        "BG COLOR", _
                                        "Blues", _
                                        "Both", _
                                        "Bright", _
                                        "BUILD DATE", _
                                        "BUILD TIME", _
                                        "BUTTON TEST", _
                                        "Cable 1", _
                                        "Cable 2", _
                                        "Cable 3", _
                                        "Cable", _
                                        "CassetteTape", _
                                        "CAV Param", _
                                        "CD", _
                                        "CD Changer", _
                                        "CD Changer 1", _
                                        "CD Changer 2", _
                                        "CD Changer 3", _
                                        "CD Player", _
                                        "CD Player 1", _
                                        "CD Player 2", _
                                        "CD Player 3", _
                                        "Channel", _
                                        "Channel Dn", _
                                        "Channel Up", _
                                        "Classical", _
                                        "Close", _
                                        "COMMAND NUM", _
                                        "CommandPool", _
                                        "COMMAND TYPE", _
                                        "Computer", _
                                        "COPY CONFIG", _
                                        "COPY TO...", _
                                        "CONTROLLER ID", _
                                        "Ctrl ID Flags", _
                                        "Country", _
                                        "CTRLR SETUP", _
                                        "Cue", _
                                        "CustomName", _
                                        "CUSTOM NAMES", _
                                        "Dance Music", _
                                        "DAT", _
                                        "Data", _
                                        "Default", _
                                        "Dflt Dev Cod", _
                                        "Deflt Dev Tp", _
                                        "Delay", _
                                        "DELAY TIME", _
                                        "Delete IR", _
                                        "DetectAudio", _
                                        "DEVICE CODE", _
                                        "DEVICE NAMES", _
                                        "DEVICE TYPE", _
                                        "Diagnostics", _
                                        "DIAGNOSTICS", _
                                        "Digtl Cable", _
                                        "Dim", _
                                        "Disable", _
                                        "Disk", _
                                        "Disk Down", _
                                        "Disk Up", _
                                        "Display", _
                                        "DISP BKLIGHT", _
                                        "DISP BLOCK", _
                                        "DISP CHAR", _
                                        "DISP ROW", _
                                        "DoNotDisturb", _
                                        "DO NOT DISTURB", _
                                        "Dolby Digitl", _
                                        "DTS", _
                                        "DSS 1", _
                                        "DSS 2", _
                                        "DSS 3", _
                                        "DSS Receiver", _
                                        "DVD", _
                                        "DVD Changer", _
                                        "DVD Changer 1", _
                                        "DVD Changer 2", _
                                        "DVD Changer 3", _
                                        "DVD Player 1", _
                                        "DVD Player 2", _
                                        "DVD Player 3", _
                                        "DVD Player", _
                                        "Enable", _
                                        "Enter", _
                                        "Error Log", _
                                        "EventHandler", _
                                        "Exit", _
                                        "ExtInterface", _
                                        "FACTORY INIT", _
                                        "false", _
                                        "Fast Forward", _
                                        "Fav/Function 1", _
                                        "Fav/Function 2", _
                                        "Favorite", _
                                        "FlashDisplay", _
                                        "FormatID", _
                                        "Front A/V In", _
                                        "FRONT A/V IN", _
                                        "Front Door", _
                                        "Function 1", _
                                        "Function 2", _
                                        "Green", _
                                        "Guide", _
                                        "Halt", _
                                        "HIGHEST NUM", _
                                        "Home Control", _
                                        "Info", _
                                        "Input", _
                                        "Internet Radio", _
                                        "IR IC Test", _
                                        "IR Learning", _
                                        "Jazz", _
                                        "Key", _
                                        "KEY CODE", _
                                        "KEY CONFIG", _
                                        "KEY FUNCTION", _
                                        "Key Hold", _
                                        "KEY NAME", _
                                        "Key Press", _
                                        "KEY TYPE", _
                                        "KEYPAD ID", _
                                        "Keypads", _
                                        "Keys", _
                                        "Laser Disk", _
                                        "Last", _
                                        "LEARN/DELETE", _
                                        "LEARN IR", _
                                        "Learn IR Now", _
                                        "Learned Code", _
                                        "Learned Code ID", _
                                        "Learned Codes", _
                                        "Learned IR", _
                                        "LEARNED SOURCE", _
                                        "LOUDNESS", _
                                        "Learned Source", _
                                        "LEARNED SOURCES", _
                                        "Macro", _
                                        "Macro 1", _
                                        "Macro 2", _
                                        "Macro 3", _
                                        "Macro 4", _
                                        "MACRO EDITOR", _
                                        "MACRO ID", _
                                        "MACRO NAME", _
                                        "MACRO NUMBER", _
                                        "Main Trigger", _
                                        "Master", _
                                        "MASTER ENABLE", _
                                        "Num Scrl Num", _
                                        "MaxLevels", _
                                        "MAX VOLUME", _
                                        "Media Server", _
                                        "Menu", _
                                        "Menu Down", _
                                        "Menu Left", _
                                        "Menu Right", _
                                        "Menu Up", _
                                        "Mini Disk", _
                                        "Minus", _
                                        "Mood Music", _
                                        "Morning Music", _
                                        "MP3", _
                                        "Mute", _
                                        "Next", _
                                        "Next Chapter", _
                                        "Next Song", _
                                        "Next Track", _
                                        "No", _
                                        "None", _
                                        "#CONTROLLERS", _
                                        "NumObjectTypes", _
                                        "NUM ZONES", _
                                        "NUMERIC IR", _
                                        "Num Prefix Cmd", _
                                        "Num Suffix Cmd", _
                                        "NUMERIC TEXT", _
                                        "Off", _
                                        "Oldies", _
                                        "On", _
                                        "Open", _
                                        "Open/Close", _
                                        "Page Down", _
                                        "PAGE ENABLE", _
                                        "Page Up", _
                                        "PAGE VOLUME", _
                                        "PARAM VALUE", _
                                        "Party", _
                                        "PARTY ENABLE", _
                                        "PARTY MODE", _
                                        "Pause", _
                                        "PeekPoke Data", _
                                        "PeekPoke Setup", _
                                        "Peripheral", _
                                        "PIP", _
                                        "PIP Move", _
                                        "PIP Swap", _
                                        "Phonograph", _
                                        "Play", _
                                        "Plus", _
                                        "Plus 10", _
                                        "Pop", _
                                        "PORT ID", _
                                        "Power", _
                                        "POWER", _
                                        "POWER MGT", _
                                        "Power On", _
                                        "Pwr Mgt Stat", _
                                        "Power On Cmd", _
                                        "POWER ON CMD?", _
                                        "Power Off", _
                                        "Power Off Cmd", _
                                        "POWER OFF CMD?", _
                                        "PREFIX CMD?", _
                                        "Preset", _
                                        "Preset Down", _
                                        "Preset Up", _
                                        "Press & Hold", _
                                        "Prev Channel", _
                                        "Prev Chapter", _
                                        "Prev Song", _
                                        "Prev Track", _
                                        "Previous", _
                                        "Product Name", _
                                        "Product Specific", _
                                        "Pro Logic", _
                                        "Program", _
                                        "Random", _
                                        "Rear Door", _
                                        "Recall", _
                                        "Record", _
                                        "Religious", _
                                        "Remote Interface", _
                                        "ReplayTV", _
                                        "Rewind", _
                                        "Rock", _
                                        "ROOT MENU", _
                                        "RUN MENU", _
                                        "Sat/DSS", _
                                        "Satellite", _
                                        "Satellite 1", _
                                        "Satellite 2", _
                                        "Satellite 3", _
                                        "SAVE CHANGES", _
                                        "SAVE TO...", _
                                        "Search Forward", _
                                        "Search Reverse", _
                                        "Select", _
                                        "SELECT A KEY", _
                                        "SENSE DELAY", _
                                        "Sense Enable", _
                                        "Sense Source", _
                                        "Sense States", _
                                        "Setup", _
                                        "SETUP MENU", _
                                        "Shared", _
                                        "Shuffle", _
                                        "Size", _
                                        "Sleep", _
                                        "Source", _
                                        "SOURCE", _
                                        "Source 1", _
                                        "Source 2", _
                                        "Source 3", _
                                        "Source 4", _
                                        "Source 5", _
                                        "Source 6", _
                                        "Source 7", _
                                        "Source 8", _
                                        "Source Name", _
                                        "SOURCE NAME", _
                                        "SOURCE NAMES", _
                                        "SOURCE NUMBER", _
                                        "SOURCE SETUP", _
                                        "SRC SEL CMD", _
                                        "SRV VOL TRIM", _
                                        "Sources", _
                                        "Special", _
                                        "Start Assignment", _
                                        "Standard Interface", _
                                        "Stop", _
                                        "Storage", _
                                        "SUCCESS?", _
                                        "SUFFIX CMD?", _
                                        "Surround Mode", _
                                        "Surround Mode 1", _
                                        "Surround Mode 2", _
                                        "Surround Mode 3", _
                                        "Surround Mode 4", _
                                        "Surround Mode 5", _
                                        "Surround Mode 6", _
                                        "Surround Mode 7", _
                                        "Surround Mode 8", _
                                        "Surround Mode 9", _
                                        "Surround Mode 10", _
                                        "Surround On/Off", _
                                        "Surround Down", _
                                        "Surround Up", _
                                        "System Config", _
                                        "System Info", _
                                        "SYSTEM INFO", _
                                        "System On", _
                                        "SYSON ENABLE", _
                                        "Tape", _
                                        "Tape 1", _
                                        "Tape 2", _
                                        "TEMPLATE TYPE", _
                                        "Terminal Receive", _
                                        "Terminal Send", _
                                        "TEST IR?", _
                                        "Theater", _
                                        "This Zone", _
                                        "TIVO", _
                                        "Trace Log", _
                                        "Track Forward", _
                                        "Track Reverse", _
                                        "TREBLE", _
                                        "Treble-", _
                                        "Treble+", _
                                        "Tree Top", _
                                        "TRIM LEVEL", _
                                        "True", _
                                        "Tuner", _
                                        "Tuner 1", _
                                        "Tuner 2", _
                                        "Tuner 3", _
                                        "Tuner/Amp", _
                                        "TURN ON SOURCE", _
                                        "TURN ON VOLUME", _
                                        "TV", _
                                        "TV/DSS", _
                                        "TV/DVD", _
                                        "TV/LD", _
                                        "TV/VCR", _
                                        "TV/Video", _
                                        "UEI", _
                                        "Universal Keypad", _
                                        "UPDATE FIRMWARE", _
                                        "USE NUM IR?", _
                                        "USER MENU", _
                                        "VCR", _
                                        "VCR1", _
                                        "VCR2", _
                                        "VERSION", _
                                        "Video Acc", _
                                        "Volume", _
                                        "VOLUME", _
                                        "Volume Up", _
                                        "Volume Down", _
                                        "Working Byte", _
                                        "Yes", _
                                        "Zone", _
                                        "ZONE", _
                                        "ZONE NUMBER", _
                                        "Zone On Cmd", _
                                        "Zone Off Cmd", _
                                        "ZONE SETUP", _
                                        "Zone Source", _
                                        "Zone Sources", _
                                        "Zone Trigger", _
                                        "ZONE VOLUME TRIM", _
                                        "Zone: 1", _
                                        "Zone: 2", _
                                        "Zone: 3", _
                                        "Zone: 4", _
                                        "Zone: 5", _
                                        "Zone: 6", _
                                        "Zone1 Source", _
                                        "Zone2 Source", _
                                        "Zone3 Source", _
                                        "Zone4 Source", _
                                        "Zone5 Source", _
                                        "Zone6 Source", _
                                        "Zone1 Volume", _
                                        "Zone2 Volume", _
                                        "Zone3 Volume", _
                                        "Zone4 Volume", _
                                        "Zone5 Volume", _
                                        "Zone6 Volume", _
                                        "Zones", _
                                        "Custom1", _
                                        "Custom2", _
                                        "Custom3", _
                                        "Custom4", _
                                        "Custom5", _
                                        "Custom6", _
                                        "Custom7", _
                                        "Custom8", _
                                        "Custom9", _
                                        "Custom10", _
                                        "External Source", _
                                        "Live/Intro", _
                                        "Setup Menu", _
                                        "Back", _
                                        "Fav Channel", _
                                        "Display Format", _
                                        "SAP", _
                                        "Slow", _
                                        "PIP On", _
                                        "PIP Off", _
                                        "PIP Freeze", _
                                        "PIP Input", _
                                        "PIP Channel Up", _
                                        "PIP Channel Down", _
                                        "PIP Multi", _
                                        "Input 1", _
                                        "Input 2", _
                                        "Input 3", _
                                        "Input 4", _
                                        "Input 5", _
                                        "Input 6", _
                                        "Input 7", _
                                        "Input 8", _
                                        "Input 9", _
                                        "Input 10", _
                                        "Zone Info", _
                                        "Please Wait", _
                                        "Disk Loading", _
                                        "DVD Suffix", _
                                        "DVD Prefix", _
                                        "10", _
                                        "Living Room", _
                                        "Kitchen", _
                                        "Bedroom", _
                                        "Bedroom 1", _
                                        "Bedroom 2", _
                                        "Bedroom 3", _
                                        "Bedroom 4", _
                                        "Bedroom 5", _
                                        "Family Room", _
                                        "Den", _
                                        "Basement", _
                                        "Front Yeard", _
                                        "Back Yard", _
                                        "Deck", _
                                        "Bathroom", _
                                        "Bathroom 1", _
                                        "Bathroom 2", _
                                        "Bathroom 3", _
                                        "Bathroom 4", _
                                        "Garden", _
                                        "Pool Area", _
                                        "Pool Room", _
                                        "Studio", _
                                        "Control Room", _
                                        "Master Bedroom", _
                                        "Dining Room", _
                                        "Tennis Court", _
                                        "Sauna", _
                                        "Office", _
                                        "Office 1", _
                                        "Office 2", _
                                        "Office 3", _
                                        "Office 4", _
                                        "AMP/RCVR SET", _
                                        "SYSTEM", _
                                        "USE STATUS?", _
                                        "BANK NAME", _
                                        "BANK #", _
                                        "MEMORY NAME", _
                                        "MEMORY #", _
                                        "TUNER #", _
                                        "REGION", _
                                        "US", _
                                        "Euro"}

            ' Each row maps a key code from the device (first column) to a generic key code
            ' (second column). No device code appears twice, so lookups from device to generic are
            ' unambiguous. Several generic codes appear twice: 7 from 109 and 27, 8 from 110 and
            ' 30, 11 from 115 and 26, 12 from 127 and 11, and 13 from 128 and 12. A top-down
            ' search for a generic code therefore hits whichever device code is listed first,
            ' which makes the row order matter. A device code with no row here has no generic
            ' equivalent in this table.
            RNET2Generic = New Integer(,) {
          {100, 0},
          {103, 1},
          {104, 2},
          {105, 3},
          {106, 4},
          {107, 5},
          {16, 6},
          {109, 7},
          {27, 7},
          {110, 8},
          {30, 8},
          {48, 34},
          {47, 35},
          {111, 9},
          {112, 10},
          {115, 11},
          {26, 11},
          {127, 12},
          {128, 13},
          {11, 12},
          {12, 13},
          {40, 60},
          {32, 53},
          {33, 54},
          {34, 56},
          {35, 57},
          {36, 55},
          {37, 59},
          {38, 58},
          {13, 43},
          {39, 61},
          {24, 44},
          {18, 64},
          {57, 65},
          {14, 62},
          {15, 63},
          {10, 14},
          {1, 15},
          {2, 16},
          {3, 17},
          {4, 18},
          {5, 19},
          {6, 20},
          {7, 21},
          {8, 22},
          {9, 23},
          {17, 38},
          {31, 66}}

            ' This must stay the last statement. Every field above is assigned before it runs, so
            ' anything CommonNew() reads from them already holds these values.
            CommonNew()

        End Sub


	End Class
End Namespace
