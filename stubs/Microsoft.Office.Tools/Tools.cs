// Stands in for the Visual Studio Tools for Office runtime (Microsoft.Office.Tools.Common): Office is a host these
// machines lack. Task panes are kept in memory with the control they hold; nothing is shown on a screen.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.Office.Core;

namespace Microsoft.Office.Tools
{
    public class CustomTaskPane : IDisposable
    {
        readonly CustomTaskPaneCollection owner;
        bool visible;
        MsoCTPDockPosition dockPosition = MsoCTPDockPosition.msoCTPDockPositionRight;

        internal CustomTaskPane(CustomTaskPaneCollection owner, UserControl control, string title, object window)
        {
            this.owner = owner; Control = control; Title = title; Window = window;
        }

        public UserControl Control { get; }
        public string Title { get; }
        public object Window { get; }
        public int Width { get; set; } = 300;
        public int Height { get; set; } = 600;
        public MsoCTPDockPositionRestrict DockPositionRestrict { get; set; }
        public bool IsDisposed { get; private set; }

        public bool Visible
        {
            get => visible;
            set { if (visible == value) return; visible = value; VisibleChanged?.Invoke(this, EventArgs.Empty); }
        }

        public MsoCTPDockPosition DockPosition
        {
            get => dockPosition;
            set { if (dockPosition == value) return; dockPosition = value; DockPositionChanged?.Invoke(this, EventArgs.Empty); }
        }

        public event EventHandler VisibleChanged;
        public event EventHandler DockPositionChanged;

        public void Dispose()
        {
            if (IsDisposed) return;
            IsDisposed = true;
            owner.Forget(this);
            Control?.Dispose();
        }
    }

    public class CustomTaskPaneCollection : IEnumerable<CustomTaskPane>, IDisposable
    {
        readonly List<CustomTaskPane> panes = new List<CustomTaskPane>();

        public int Count => panes.Count;

        [IndexerName("Item")]
        public CustomTaskPane this[int index] => panes[index];

        public CustomTaskPane Add(UserControl control, string title) => Add(control, title, null);

        public CustomTaskPane Add(UserControl control, string title, object window)
        {
            var pane = new CustomTaskPane(this, control, title, window);
            panes.Add(pane);
            return pane;
        }

        public bool Remove(CustomTaskPane customTaskPane)
        {
            if (!panes.Contains(customTaskPane)) return false;
            customTaskPane.Dispose();
            return true;
        }

        public void RemoveAt(int index) => Remove(panes[index]);
        internal void Forget(CustomTaskPane pane) => panes.Remove(pane);
        public void Dispose() { foreach (var pane in panes.ToList()) pane.Dispose(); }
        public IEnumerator<CustomTaskPane> GetEnumerator() => panes.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>What an Office add-in class derives from: the host starts it, asks it for its ribbon, and stops it.</summary>
    public abstract class AddInBase : IDisposable
    {
        public CustomTaskPaneCollection CustomTaskPanes { get; } = new CustomTaskPaneCollection();

        public event EventHandler Startup;
        public event EventHandler Shutdown;

        /// <summary>What the host calls once the add-in is loaded.</summary>
        public virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);

        /// <summary>What the host calls before it unloads the add-in.</summary>
        public virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);

        /// <summary>The ribbon the host asks for; null when the add-in has none.</summary>
        protected virtual IRibbonExtensibility CreateRibbonExtensibilityObject() => null;

        /// <summary>The object the host hands to other programs through COMAddIn.Object.</summary>
        protected virtual object RequestComAddInAutomationService() => null;

        public IRibbonExtensibility GetRibbonExtensibility() => CreateRibbonExtensibilityObject();
        public object GetAutomationObject() => RequestComAddInAutomationService();

        /// <summary>
        /// What the host does once it has loaded the add-in: lists it, connected, among its COM add-ins
        /// under its ProgID, with the automation object the add-in hands out as the entry's Object.
        /// </summary>
        public COMAddIn ConnectTo(COMAddIns hostAddIns, string progId) =>
            hostAddIns.Keep(new COMAddIn { ProgId = progId, Connect = true, Object = GetAutomationObject() });

        public void Dispose() => CustomTaskPanes.Dispose();
    }

    /// <summary>What Office hands a ribbon callback: the control the user pressed, with its id and tag.</summary>
    public class PressedRibbonControl : IRibbonControl
    {
        public PressedRibbonControl(string id, string tag = null, object context = null) { Id = id; Tag = tag; Context = context; }
        public string Id { get; }
        public string Tag { get; }
        public object Context { get; }
    }

    /// <summary>The loaded ribbon Office hands to the ribbon's onLoad: it keeps what the add-in asks to redraw.</summary>
    public class LoadedRibbonUI : IRibbonUI
    {
        public List<string> Invalidated { get; } = new List<string>();
        public string ActivatedTab { get; private set; }
        public void Invalidate() => Invalidated.Add("*");
        public void InvalidateControl(string ControlID) => Invalidated.Add(ControlID);
        public void InvalidateControlMso(string ControlID) => Invalidated.Add(ControlID);
        public void ActivateTab(string ControlID) => ActivatedTab = ControlID;
    }
}
