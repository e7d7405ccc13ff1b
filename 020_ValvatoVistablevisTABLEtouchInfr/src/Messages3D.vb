''' <summary>
''' Benutzen Sie Valvato.Vistable.TypeLibrary.Messages3D. Wird nur noch für alten 3D-Client hier gebraucht.
''' </summary>
<Obsolete("Valvato.Vistable.TypeLibrary.Messages3D nutzen. Wird nur noch für alten 3D-Client hier gebraucht.")>
Public NotInheritable Class Messages3D

    ''' <summary>
    ''' Each member sets its number explicitly, running without gaps from 0 to 51, so a new command
    ''' takes the next free number, 52, and existing numbers keep their values.
    ''' </summary>
    Public Enum Commands
        ' Kamera
        FLAG_CAMERA_START = 0
        FLAG_CAMERA_ZMOVE = 1
        FLAG_CAMERA_PIVOT = 2
        FLAG_CAMERA_ZOOM = 3
        FLAG_CAMERA_MOVE = 4
        FLAG_CAMERA_SETPOS = 5
        ''' <summary>
        ''' Named as coming from the 3D side, as is FLAG_ZPOS_FROM_3D at 39.
        ''' </summary>
        FLAG_CAMERAPOSUPDATE_FROM3D = 6

        ' Objekt Verwaltung
        FLAG_OBJECT_ADDED = 7
        FLAG_OBJECT_ZMOVE = 8
        FLAG_OBJECT_REMOVE = 9
        FLAG_OBJECT_COLOR = 10
        FLAG_OBJECT_RENAME = 11
        FLAG_OBJECT_MOVE = 12
        FLAG_OBJECT_COPY = 13
        FLAG_OBJECT_SCALE = 14
        FLAG_OBJECT_VISIBLE = 15
        FLAG_OBJECT_SELECT = 16
        FLAG_OBJECT_DESELECT = 17
        FLAG_POLYGON = 18

        ' Schatten
        FLAG_SHADOW_VISIBLE = 19
        'Grid
        FLAG_SWITCH_GRID = 20

        ' Progressbar TASK
        FLAG_PROGRESS_INIT = 21

        ' Levelbar Task
        FLAG_LEVEL_INIT = 22
        FLAG_LEVEL_UPDATE = 23

        'Standardclient
        FLAG_CLIENT_DEFAULT = 24

        'Beenden
        FLAG_EXIT_SILENT = 25

        'TXT objekt
        FLAG_OBJECT_TXTPROP = 26
        ''' <summary>
        ''' Has its own number, apart from FLAG_OBJECT_SELECT (16) and FLAG_OBJECT_DESELECT (17), so
        ''' the 3D variants can be told apart from those.
        ''' </summary>
        FLAG_OBJECT_SELECT3D = 27
        FLAG_OBJECT_DESELECTALL3D = 28

        ' Camera Aspect Ratio
        FLAG_CAMERA_ASPECT_RATIO = 29

        ' DXFLayer Visibility
        FLAG_DXF_LAYER_VISIBILITY = 30

        ' Show Window
        FLAG_SHOWWINDOW = 31

        'Arrayeigenschaften
        FLAG_ARRAY = 32

        'Arrayreset
        FLAG_ARRAY_RESET = 33

        'Level
        FLAG_FLOWDATA_REQUEST = 34
        ''' <summary>
        ''' Paired with FLAG_FLOWDATA_REQUEST (34) as request and response.
        ''' </summary>
        FLAG_FLOWDATA_RESPONSE = 35

        FLAG_SANKEY_INVALIDATE = 36
        FLAG_SANKEY_ON = 37
        FLAG_SANKEY_OFF = 38

        ' Zpos (onmovezposed)
        FLAG_ZPOS_FROM_3D = 39

        FLAG_SELECTION_COMPLETE = 40

        ''' <summary>
        ''' Values 41 to 43 form one group: the plain flag plus its cancel and finished variants.
        ''' </summary>
        FLAG_TRACKINGSHOT = 41
        FLAG_TRACKINGSHOT_CANCEL = 42
        FLAG_TRACKINGSHOT_FINISHED = 43
        FLAG_LAYOUT_LOADED = 44

        FLAG_OBJECT_TRANSP = 45
        ''' <summary>
        ''' Layer flags run from 46 to 50, with FLAG_OBJECT_TRANSFERTOLAYER at 51.
        ''' FLAG_LAYER_VISIBILITY (48) is a different value from FLAG_DXF_LAYER_VISIBILITY (30).
        ''' </summary>
        FLAG_LAYER_ADD = 46
        FLAG_LAYER_REMOVE = 47
        FLAG_LAYER_VISIBILITY = 48
        FLAG_LAYER_LOCK = 49
        FLAG_LAYER_RENAME = 50
        FLAG_OBJECT_TRANSFERTOLAYER = 51
    End Enum

End Class
