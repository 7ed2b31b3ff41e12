'------------------------------------------------------------------------------
' The core's Properties.Resources, strongly typed as the resource generator writes them.
' Every image is a blank placeholder (Resources/Placeholder.png, FloatingWindowBackground.png).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace Properties

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvolin.Properties.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property _3rdparty_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_3rdparty_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Attach_16x() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Attach_16x"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property cloud() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cloud"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property communication_adaptor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("communication_adaptor"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteRed() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteRed"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Document() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Document_H_Line() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document_H_Line"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Document_H_Text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document_H_Text"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Edit_Redo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Redo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Edit_Undo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Undo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property emergency_shutdown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("emergency_shutdown"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property exclamation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("exclamation"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property ExpandSystemTree() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExpandSystemTree"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property FloatingWindowBackground() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FloatingWindowBackground"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property icon_check() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_check"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property icon_critical() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_critical"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property icon_exclamation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_exclamation"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property icon_information() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_information"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_Branch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Branch"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_ControlWire() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_ControlWire"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_Length() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Length"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_PowerSupplyWire() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_PowerSupplyWire"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_Tube() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Tube"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_Tube_Free() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Tube_Free"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Input_TubeDiameter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_TubeDiameter"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property intelligent_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("intelligent_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property link() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("link"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property lonworks_interface() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lonworks_interface"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property lorvolin_logo_small() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("lorvolin_logo_small"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property MoveDown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MoveDown"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property MoveUp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MoveUp"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property NavBack() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavBack"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property NavForward() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NavForward"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property NewDocument() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDocument"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property NewDrawingPage() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDrawingPage"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property onoff_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("onoff_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property p_aims() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("p_aims"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Properties"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property relay_board() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("relay_board"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property remote_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("remote_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property schedule_timer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("schedule_timer"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property seripara_io() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("seripara_io"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property software() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("software"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property system_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("system_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbar_grid() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_grid"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbar_iceunit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_iceunit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_bacnet_adaptor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_bacnet_adaptor"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_ballvalve() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_ballvalve"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_branch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_branch"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_ca() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_ca"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_controller() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_controller"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_controller_adaptor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_controller_adaptor"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_csvkit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_csvkit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_drawline() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_drawline"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_eee_valve() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_eee_valve"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_elb() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_elb"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_gw() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_gw"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_header() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_header"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_hrbox() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_hrbox"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_hrbox_w() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_hrbox_w"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_ic() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_ic"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_indoorunit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_indoorunit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_link() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_link"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_mc() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_mc"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_oc() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_oc"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_outdoorunit_ghp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_outdoorunit_ghp"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_outdoorunit_pac() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_outdoorunit_pac"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_picture() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_picture"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_PrintRange() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_PrintRange"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_pulse_meter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_pulse_meter"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_rap_valve() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rap_valve"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_reducer() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_reducer"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_remote_monitoring_adaptor() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_remote_monitoring_adaptor"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_remote_station() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_remote_station"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_riser() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_riser"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_rotate_left() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rotate_left"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_rotate_right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rotate_right"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_sc() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_sc"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_ssvkit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_ssvkit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_st() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_st"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_svkit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_svkit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_text"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_triple_bottom() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_bottom"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_triple_left() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_left"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_triple_right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_right"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_triple_top() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_top"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_updown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_updown"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_zoomall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomall"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_zoomin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomin"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_zoomout() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomout"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property toolbox_zoomsystem() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomsystem"), System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
