/*
 * Keeps each viewport cursor kind in two forms: WPF cursors in the inherited dictionary and
 * Windows Forms cursors in a separate map that SetCursorMap must supply before LoadCursors fills
 * it. Cursors built from caller streams are wrapped in entries that own a private copy of the
 * bytes, and these entries are kept in two lists so that replacing or disposing a cursor also
 * releases its buffer. Replacement looks the old cursor up in those lists, so stock cursors and
 * the four resource cursors are never disposed on replacement. Windows Forms work is skipped while
 * the viewport reports design mode.
 */
using System;
using System.Collections.Generic;
using System.IO;
using devDept.Geometry;
using devDept.Eyeshot;
using Cursor = System.Windows.Forms.Cursor;

/// <summary>
/// Type which manages a list of Cursors
/// </summary>
internal sealed class CursorCache : Dictionary<cursorType, System.Windows.Input.Cursor>, IDisposable
{
    private ViewportLayout viewport;
    /// <summary>
    /// Holds the Windows Forms cursor for each kind; it is null until SetCursorMap is called, and
    /// every lookup goes through GetCursorMap.
    /// </summary>
    private Dictionary<cursorType, Cursor> windowsFormsCursors;

    /// <summary>
    /// Owns the Windows Forms cursors made from custom streams; only cursors listed here are
    /// disposed when replaced.
    /// </summary>
    private List<FormCursorEntry> customWindowsCursors = new List<FormCursorEntry>();
    /// <summary>
    /// Same ownership list for the WPF cursors made from custom streams.
    /// </summary>
    private List<WpfCursorEntry> customWPFCursors = new List<WpfCursorEntry>();

    public CursorCache(ViewportLayout viewport)
    {
        this.viewport = viewport;
    }

    /// <summary>
    /// Releases the four resource cursors and the pick cursor, then every custom entry with its
    /// buffer; neither dictionary is cleared, so their values are disposed objects afterwards.
    /// </summary>
    public void Dispose()
    {
        if (ZoomWindowCursor != null)
            ZoomWindowCursor.Dispose();
        if (ZoomCursor != null)
            ZoomCursor.Dispose();
        if (PanCursor != null)
            PanCursor.Dispose();
        if (RotateCursor != null)
            RotateCursor.Dispose();
        if (PickCursor != null)
            PickCursor.Dispose();

        for (int i = 0; i < customWindowsCursors.Count; i++)
            customWindowsCursors[i].Dispose();

        customWindowsCursors.Clear();

        for (int i = 0; i < customWPFCursors.Count; i++)
            customWPFCursors[i].Dispose();

        customWPFCursors.Clear();

    }

    internal Dictionary<cursorType, Cursor> GetCursorMap()
    {
        return windowsFormsCursors;
    }

    internal void SetCursorMap(Dictionary<cursorType, Cursor> value)
    {
        windowsFormsCursors = value;
    }

    internal Cursor ZoomWindowCursor;
    internal Cursor ZoomCursor;
    internal Cursor PanCursor;
    internal Cursor RotateCursor;
    internal Cursor PickCursor;
    internal Cursor DefaultCursor;

    /// <summary>
    /// Each resource must resolve through Application.GetResourceStream. Because the map is filled
    /// with Add, calling this a second time on the same map throws on the duplicate keys.
    /// </summary>
    public void LoadCursors(Uri zoomWindowCursorResource, Uri zoomCursorResource, Uri panCursorResource, Uri rotateCursorResource)
    {
        ZoomWindowCursor = new System.Windows.Forms.Cursor(System.Windows.Application.GetResourceStream(zoomWindowCursorResource).Stream);
        ZoomCursor = new System.Windows.Forms.Cursor(System.Windows.Application.GetResourceStream(zoomCursorResource).Stream);
        PanCursor = new System.Windows.Forms.Cursor(System.Windows.Application.GetResourceStream(panCursorResource).Stream);
        RotateCursor = new System.Windows.Forms.Cursor(System.Windows.Application.GetResourceStream(rotateCursorResource).Stream);
        PickCursor = new System.Windows.Forms.Cursor(viewport.LoadPickCursor());

        SetDefaultWindowsFormsCursors();
    }

    /// <summary>
    /// The Default entry takes whatever DefaultCursor holds at this point, which is null unless
    /// SetDefaultCursorStream ran earlier in non-design mode.
    /// </summary>
    private void SetDefaultWindowsFormsCursors()
    {
        GetCursorMap().Add(cursorType.Default, DefaultCursor);
        GetCursorMap().Add(cursorType.ZoomWindow, ZoomWindowCursor);
        GetCursorMap().Add(cursorType.Zoom, ZoomCursor);
        GetCursorMap().Add(cursorType.Pan, PanCursor);
        GetCursorMap().Add(cursorType.Rotate, RotateCursor);
        GetCursorMap().Add(cursorType.Pick, PickCursor);
        GetCursorMap().Add(cursorType.Cross, System.Windows.Forms.Cursors.Cross);
        GetCursorMap().Add(cursorType.Arrow, System.Windows.Forms.Cursors.Arrow);
        GetCursorMap().Add(cursorType.Hand, System.Windows.Forms.Cursors.Hand);
        GetCursorMap().Add(cursorType.Help, System.Windows.Forms.Cursors.Help);
        GetCursorMap().Add(cursorType.IBeam, System.Windows.Forms.Cursors.IBeam);
        GetCursorMap().Add(cursorType.No, System.Windows.Forms.Cursors.No);
        GetCursorMap().Add(cursorType.UpArrow, System.Windows.Forms.Cursors.UpArrow);
        GetCursorMap().Add(cursorType.AppStarting, System.Windows.Forms.Cursors.AppStarting);
        GetCursorMap().Add(cursorType.Wait, System.Windows.Forms.Cursors.WaitCursor);
    }

    /// <summary>
    /// Returns the previous cursor, or Cursors.Default when the kind had no entry; the indexer then
    /// adds or overwrites the key.
    /// </summary>
    internal Cursor ReplaceCursor(cursorType cursor, Cursor newCursor)
    {
        var oldCursor = GetCursor(cursor);
        GetCursorMap()[cursor] = newCursor;
        return oldCursor;
    }

    /// <summary>
    /// Absent kinds fall back to the system default cursor rather than null.
    /// </summary>
    internal Cursor GetCursor(cursorType cursor)
    {
        Cursor result;
        if(GetCursorMap().TryGetValue(cursor, out result))
            return result;
        else
            return System.Windows.Forms.Cursors.Default;
    }


    /// <summary>
    /// The WPF dictionary must already contain this kind, since the base indexer throws when the
    /// key is missing.
    /// </summary>
    public void SetCursorFromStream(cursorType cursor, Stream stream)
    {
        RemoveCursor(base[cursor]);
        var cursorContainer = new WpfCursorEntry(stream);
        base[cursor] = cursorContainer.wpfCursor;
        customWPFCursors.Add(cursorContainer);

        // In design mode only the WPF cursor changes and the Windows Forms map keeps its old
        // cursor.
        if (!viewport.IsInDesignMode())
        {
            RemoveCursor(GetCursorMap()[cursor]);
            // This reads the caller's stream from the position the WPF entry restored, so both
            // cursors start at the same offset.
            GetCursorMap()[cursor] = new Cursor(stream);
            customWindowsCursors.Add(new FormCursorEntry(GetCursorMap()[cursor], stream));
        }
    }

    /// <summary>
    /// Disposes and forgets the entry only when the cursor was created here; stock or resource
    /// cursors give a null entry and are left untouched.
    /// </summary>
    private void RemoveCursor(Cursor item)
    {
        var list = customWindowsCursors;
        var cursorContainer = FindCursor(list, item);
        RemoveCursor(list, cursorContainer);
    }

    private static void RemoveCursor<T>(IList<T> list, T item) where T : IDisposable
    {
        if (item != null)
        {
            item.Dispose();
            list.Remove(item);
        }
    }

    /// <summary>
    /// Matches by reference, so an equal but distinct cursor object is not found.
    /// </summary>
    private static FormCursorEntry FindCursor(IList<FormCursorEntry> list, Cursor cursor)
    {
        for (int i = 0; i < list.Count; i++)
        {
            if (list[i].formCursor == cursor)
                return list[i];
        }
        return null;
    }

    private void RemoveCursor(System.Windows.Input.Cursor item)
    {
        var cursorContainer = FindWpfEntry(item);
        RemoveCursor(customWPFCursors, cursorContainer);
    }

    public WpfCursorEntry FindWpfEntry(System.Windows.Input.Cursor cursor)
    {
        var list = customWPFCursors;
        for (int i = 0; i < list.Count; i++)
        {
            if (list[i].wpfCursor == cursor)
                return list[i];
        }
        return null;
    }

    /// <summary>
    /// Replaces the default cursor on both sides, tells the viewport about the new WPF default when
    /// it has cursor types, and shows it at once when no action mode is running.
    /// </summary>
    public void SetDefaultCursorStream(Stream stream)
    {
        RemoveCursor(viewport.defaultCursor);
        
        var cursorContainer = new WpfCursorEntry(stream);
        viewport.defaultCursor = cursorContainer.wpfCursor;
        customWPFCursors.Add(cursorContainer);

        if (viewport.CursorTypes != null)
        {
            viewport.OnCursorTypeChanging(cursorType.Default, viewport.defaultCursor);
        }

        if (!viewport.IsInDesignMode())
        {
            // The previous custom default is disposed before its map slot is overwritten, so no
            // caller should still hold it.
            RemoveCursor(DefaultCursor);
            var windowsCursorContainer = new FormCursorEntry(stream);
            DefaultCursor = windowsCursorContainer.formCursor;
            customWindowsCursors.Add(windowsCursorContainer);

            ReplaceCursor(cursorType.Default, DefaultCursor);
        }

        // While an action mode is active the current cursor stays, and the new default shows up
        // only when the viewport next switches back to it.
        if (viewport.ActionMode == actionType.None)
        {
            if (!viewport.IsInDesignMode())
            {
                if(viewport.controlForForms != null)
                    viewport.controlForForms.Cursor = DefaultCursor;
            }
            viewport.Cursor = viewport.defaultCursor;
        }
    }

    /// <summary>
    /// Sets the windows custom cursor.
    /// </summary>
    public void SetActiveCursorStream(Stream stream)
    {
        // The default is skipped here so that replacing the active cursor never disposes the
        // default still in use.
        if (viewport.Cursor != viewport.defaultCursor)
            RemoveCursor(viewport.Cursor);

        var cursorContainer = new WpfCursorEntry(stream);
        viewport.Cursor = cursorContainer.wpfCursor;
        customWPFCursors.Add(cursorContainer);

        if (!viewport.IsInDesignMode())
        {
            // Same guard on the Windows Forms side, comparing against DefaultCursor.
            if (viewport.controlForForms.Cursor != DefaultCursor)
                RemoveCursor(viewport.controlForForms.Cursor);

            viewport.controlForForms.Cursor = new Cursor(stream);
            customWindowsCursors.Add(new FormCursorEntry(viewport.controlForForms.Cursor, stream));
        }
    }

    /// <summary>
    /// Owns a MemoryStream copy of the source, which stays open as long as a cursor made from it is
    /// in use.
    /// </summary>
    internal class StreamBuffer : IDisposable
    {
        public MemoryStream memory;

        public StreamBuffer(Stream stream)
        {
            memory = new MemoryStream();
            // The source position is saved and restored, so the same stream can be read again by
            // the next constructor; for example, a stream at offset 0 is back at 0 after the copy.
            long position = stream.Position;
            stream.CopyTo(memory);
            stream.Position = position;
            // The copy holds only the bytes from the source's offset onward, so it is read from
            // its start, just as a direct read would begin at that offset.
            memory.Position = 0;
        }

        public virtual void Dispose()
        {
            memory.Close();
        }
    }

    internal sealed class FormCursorEntry : StreamBuffer
    {
        public Cursor formCursor;

        /// <summary>
        /// Takes ownership of a cursor made elsewhere; the buffer is kept only so both are released
        /// together.
        /// </summary>
        public FormCursorEntry(Cursor cursor, Stream stream) : base(stream)
        {
            formCursor = cursor;
        }

        /// <summary>
        /// Builds the cursor from the private copy, leaving the caller's stream free to be closed.
        /// </summary>
        public FormCursorEntry(Stream stream) : base(stream)
        {
            formCursor = new Cursor(memory);
        }

        /// <summary>
        /// Disposing the entry closes the buffer and disposes the cursor; after that, the cursor
        /// must not stay assigned to a control.
        /// </summary>
        public override void Dispose()
        {
            base.Dispose();
            formCursor.Dispose();
        }
    }

    /// <summary>
    /// Same pairing for a WPF cursor, always built from the private copy.
    /// </summary>
    internal sealed class WpfCursorEntry : StreamBuffer
    {
        public System.Windows.Input.Cursor wpfCursor;

        public WpfCursorEntry(Stream stream) : base(stream)
        {
            wpfCursor = new System.Windows.Input.Cursor(memory);
        }

        public override void Dispose()
        {
            base.Dispose();
            wpfCursor.Dispose();
        }
    }
}


/// <summary>
/// Groups exactly four points with an integer Index that starts at zero.
/// </summary>
internal sealed class PointSet
{
    public int Index;
    public Point3D[] Points;

    /// <summary>
    /// Every slot gets its own new Point3D, so no element of Points is null and no two slots share
    /// an instance.
    /// </summary>
    public PointSet()
    {
        Index = 0;
        Points = new Point3D[4];
        for (int i = 0; i < 4; i++)
            Points[i] = new Point3D();
    }
}
