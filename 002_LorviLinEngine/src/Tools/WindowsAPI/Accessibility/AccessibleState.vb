Option Explicit On
Option Strict On
Option Infer Off

Namespace Tools.WindowsAPI.Accessibility
<Flags>
Public Enum AccessibleState
  ''' <summary>
  ''' Zero, so a HasFlag test for NORMAL is always True; compare for equality instead.
  ''' </summary>
  STATE_SYSTEM_NORMAL = &H0
  STATE_SYSTEM_UNAVAILABLE = &H1 '     The object is unavailable.
  STATE_SYSTEM_SELECTED = &H2
  STATE_SYSTEM_FOCUSED = &H4
  STATE_SYSTEM_PRESSED = &H8
  STATE_SYSTEM_CHECKED = &H10
  ''' <summary>
  ''' MIXED and INDETERMINATE share one bit, so either name may be shown for it.
  ''' </summary>
  STATE_SYSTEM_MIXED = &H20
  STATE_SYSTEM_INDETERMINATE = &H20
  STATE_SYSTEM_READONLY = &H40 '        This object is read-only.
  STATE_SYSTEM_HOTTRACKED = &H80 '  This object is "hot," meaning that the object is displayed differently to indicate that the mouse is pointing at it.
  STATE_SYSTEM_DEFAULT = &H100
  STATE_SYSTEM_EXPANDED = &H200 '   This object is expanded.
  STATE_SYSTEM_COLLAPSED = &H400 '  This object is collapsed.
  STATE_SYSTEM_BUSY = &H800 ' 'obsolete
  STATE_SYSTEM_FLOATING = &H1000 '  The object is floating; that is, it is a separate window that contains a toolbar that can be moved.
  STATE_SYSTEM_MARQUEED = &H2000
  STATE_SYSTEM_ANIMATED = &H4000  ' MSAA version 2.0: The object is animated; for example, a search, copy, or delete animation. 
  STATE_SYSTEM_INVISIBLE = &H8000 '
  STATE_SYSTEM_OFFSCREEN = &H10000
  STATE_SYSTEM_SIZEABLE = &H20000
  STATE_SYSTEM_MOVEABLE = &H40000
  STATE_SYSTEM_SELFVOICING = &H80000
  STATE_SYSTEM_FOCUSABLE = &H100000
  STATE_SYSTEM_SELECTABLE = &H200000
  STATE_SYSTEM_LINKED = &H400000
  'STATE_SYSTEM_LINKED and STATE_SYSTEM_TRAVERSED are both used in anchors whether or not they
  'have been used.It is correct to check for both STATE_SYSTEM_LINKED and STATE_SYSTEM_TRAVERSED to determine
  ' whether an anchor has been used.
  STATE_SYSTEM_TRAVERSED = &H800000    'The link has been traversed.
  STATE_SYSTEM_MULTISELECTABLE = &H1000000 '    The object can accept multiple selected children.
  STATE_SYSTEM_EXTSELECTABLE = &H2000000 '  The object can accept multiple selected children. Use STATE_SYSTEM_MULTISELECTABLE. The older name 
        '  is provided for compatibility with earlier versions of Active Accessibility.
  STATE_SYSTEM_ALERT_LOW = &H4000000 '      This is an alert of low-level importance.
  STATE_SYSTEM_ALERT_MEDIUM = &H8000000 '   This is an alert of medium-level importance.
  STATE_SYSTEM_ALERT_HIGH = &H10000000 'This is an alert of high-level importance.
  STATE_SYSTEM_PROTECTED = &H20000000
  ''' <summary>
  ''' All bits 0 to 30 set: a mask of every state, not a single state, so HasFlag(VALID) is True
  ''' only when all of them are set.
  ''' </summary>
  STATE_SYSTEM_VALID = &H7FFFFFFF
End Enum
End Namespace
