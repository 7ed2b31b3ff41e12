'------------------------------------------------------------------------------
' The core's own resources (My.Resources), strongly typed as the resource generator writes them.
' Every image is a blank placeholder (Resources/Placeholder.png, .ico, FloatingWindowBackground.png).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Lorvolin.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property actual_capacity() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("actual_capacity"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property central_contoller_manager() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("central_contoller_manager"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Copy() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Copy"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cut() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cut"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteCorrespondingPipe() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteCorrespondingPipe"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DeleteRed() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DeleteRed"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Document() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Document"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentIcon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("DocumentIcon"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Edit_Redo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Redo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_Undo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_Undo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property exclamation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("exclamation"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FloatingWindowBackground() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FloatingWindowBackground"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FontSize_16x() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FontSize_16x"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GenerateSchematic() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GenerateSchematic"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HTMLPage() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HTMLPage"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon_exclamation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_exclamation"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property icon_information() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("icon_information"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_Branch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Branch"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_ControlWire() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_ControlWire"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_Height() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Height"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_Length() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Length"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_PowerSupplyWire() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_PowerSupplyWire"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_Tube() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Tube"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_Tube_Free() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_Tube_Free"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Input_TubeDiameter() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Input_TubeDiameter"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property InsertRow() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("InsertRow"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property link_system_list() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("link_system_list"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MoveDown() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MoveDown"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MoveUp() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MoveUp"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewDocument() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewDocument"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Open() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Open"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Paste() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Paste"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pdficon_small() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pdficon_small"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Print() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Print"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property print_item() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("print_item"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Properties() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Properties"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Save() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property table_edit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("table_edit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_address() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_address"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_AutoTubingHeader() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_AutoTubingHeader"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_AutoTubingHRBox() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_AutoTubingHRBox"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_export_dxf() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_export_dxf"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_export_text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_export_text"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_handscroll() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_handscroll"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_iceunit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_iceunit"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_import_text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_import_text"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbar_IncreaseTubingSize() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbar_IncreaseTubingSize"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_autotubing() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_autotubing"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_branch() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_branch"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_floormanager() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_floormanager"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_grouping() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_grouping"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_picture() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_picture"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolBox_PipingLengthCheck() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolBox_PipingLengthCheck"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_rotate_angle() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rotate_angle"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_rotate_left() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rotate_left"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_rotate_right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_rotate_right"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_show_origin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_show_origin"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_triple_bottom() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_bottom"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_triple_left() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_left"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_triple_right() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_right"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_triple_top() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_triple_top"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_ungrouping() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_ungrouping"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_zoomall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomall"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_zoomin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomin"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_zoomout() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomout"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property toolbox_zoomsystem() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolbox_zoomsystem"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
