using System;
using System.Text;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Control;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot
{
    /// <summary>
    /// Provides the ability to build, display and analyze 3D models.
    /// </summary>
    [System.ComponentModel.ToolboxItem(true)]
    [System.ComponentModel.Description("Provides the ability to build, display and analyze 3D models.")]
    [System.Drawing.ToolboxBitmap(typeof(ViewportLayout))]
    public partial class ViewportLayout : ViewportLayoutBase
    {
        [Description("Default material attributes used by the entities without their own material.")]
        [Category("ViewportLayout")]
        public Material DefaultMaterial
        {
            // Stored in designerState rather than in a field of this class.
            get { return designerState.DefaultMaterial; }
            set
            {
                designerState.DefaultMaterial = value;
                // The render context reprocesses the material before the layout update so that
                // entities without their own material pick up the new default.
                renderContext.ProcessMaterial();
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsDefaultMaterialChanged()
        {
            Material defaultMaterialLocal = new Material();

            return DefaultMaterial.Ambient != defaultMaterialLocal.Ambient
                  || DefaultMaterial.Specular != defaultMaterialLocal.Specular
                  || !DefaultMaterial.Shininess.Equals(defaultMaterialLocal.Shininess);
        }

        // Resets Property to default value.
        internal void ResetDefaultMaterial()
        {
            // Reset goes through designerState. Unlike the setter, it does not call
            // ProcessMaterial.
            designerState.ResetDefaultMaterial();
            UpdateViewportLayout();
        }

        private static double DefaultGroundPlaneDistance()
        {
            return 0;
        }

        [Description("Distance between the ground plane and the model's bounding box expressed as a fraction of the model height (range 0-1).")]
        [Category("ViewportLayout")]
        public double GroundPlaneDistance
        {
            get { return groundPlaneDistance; }
            set { groundPlaneDistance = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsGroundPlaneDistanceChanged()
        {
            // The default distance is 0, meaning the ground plane touches the model's bounding
            // box.
            return GroundPlaneDistance != DefaultGroundPlaneDistance();
        }

        // Resets Property to default value.
        internal void ResetGroundPlaneDistance()
        {
            GroundPlaneDistance = DefaultGroundPlaneDistance();
        }

        [Description("Planar shadow's opacity (range 0-1).")]
        [Category("ViewportLayout")]
        public double PlanarShadowOpacity
        {
            get { return planarShadowOpacity; }
            set { planarShadowOpacity = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsPlanarShadowOpacityChanged()
        {
            // The default opacity is 0.2 on the 0-1 scale.
            return PlanarShadowOpacity != DefaultPlanarShadowOpacity();
        }

        // Resets Property to default value.
        internal void ResetPlanarShadowOpacity()
        {
            PlanarShadowOpacity = DefaultPlanarShadowOpacity();
        }

        private static double DefaultPlanarShadowOpacity()
        {
            return 0.2;
        }

        public CoordinateSystemIcon GetCoordinateSystemIcon()
        {
            // Returns the icon of the active viewport only. ActiveViewport must index an existing
            // viewport.
            return Viewports[ActiveViewport].coordinateSystemIcon;
        }

        public ViewCubeIcon GetViewCubeIcon()
        {
            return Viewports[ActiveViewport].viewCubeIcon;
        }

        #region Clipping planes
        /// <summary>
        /// Clipping plane 1 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 1 attributes.")]
        public ClippingPlane ClippingPlane1
        {
            get
            {
                return (ClippingPlane)clippingPlanes[0] ;
            }

            set
            {
                // The plane is stored before the layout update. Its back-reference to this control
                // is set afterwards.
                clippingPlanes[0] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[0]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane1Changed()
        {
            // The plane counts as changed when it is active, or its normal differs from +Z, or its
            // distance is not zero. This matches the defaults that ResetClippingPlane1 builds.
            return
                clippingPlanes[0].Active ||
                (Point3D)clippingPlanes[0].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[0].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane1()
        {
            // The default plane is inactive, has a +Z normal and sits at distance 0. Any change to
            // this must be mirrored in IsClippingPlane1Changed.
            ClippingPlane1 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }

        /// <summary>
        /// Clipping plane 2 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 2 attributes.")]
        public ClippingPlane ClippingPlane2
        {
            get
            {
                return (ClippingPlane)clippingPlanes[1];
            }
            set
            {
                clippingPlanes[1] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[1]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane2Changed()
        {
            return
                clippingPlanes[1].Active ||
                (Point3D)clippingPlanes[1].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[1].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane2()
        {
            ClippingPlane2 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }

        /// <summary>
        /// Clipping plane 3 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 3 attributes.")]
        public ClippingPlane ClippingPlane3
        {
            get
            {
                return (ClippingPlane)clippingPlanes[2];
            }
            set
            {
                clippingPlanes[2] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[2]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane3Changed()
        {
            return
                clippingPlanes[2].Active ||
                (Point3D)clippingPlanes[2].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[2].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane3()
        {
            ClippingPlane3 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }

        /// <summary>
        /// Clipping plane 4 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 4 attributes.")]
        public ClippingPlane ClippingPlane4
        {
            get
            {
                return (ClippingPlane)clippingPlanes[3];
            }
            set
            {
                clippingPlanes[3] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[3]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane4Changed()
        {
            return
                clippingPlanes[3].Active ||
                (Point3D)clippingPlanes[3].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[3].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane4()
        {
            ClippingPlane4 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }

        /// <summary>
        /// Clipping plane 5 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 5 attributes.")]
        public ClippingPlane ClippingPlane5
        {
            get
            {
                return (ClippingPlane)clippingPlanes[4];
            }
            set
            {
                clippingPlanes[4] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[4]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane5Changed()
        {
            return
                clippingPlanes[4].Active ||
                (Point3D)clippingPlanes[4].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[4].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane5()
        {
            ClippingPlane5 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }

        /// <summary>
        /// Clipping plane 6 attributes.
        /// </summary>
        [Category("ViewportLayout - Clipping planes")]
        [Description("Clipping plane 6 attributes.")]
        public ClippingPlane ClippingPlane6
        {
            get
            {
                return (ClippingPlane)clippingPlanes[5];
            }
            set
            {
                clippingPlanes[5] = value;
                UpdateViewportLayout();
                ((ClippingPlane)clippingPlanes[5]).viewportLayout = this;
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsClippingPlane6Changed()
        {
            return
                clippingPlanes[5].Active ||
                (Point3D)clippingPlanes[5].Normal != (Point3D)Vector3D.AxisZ ||
                clippingPlanes[5].Distance != 0;
        }

        // Resets Property to default value.
        internal void ResetClippingPlane6()
        {
            ClippingPlane6 = new ClippingPlane(Vector3D.AxisZ, 0, false);
        }
        #endregion

        /// <summary>
        /// True as soon as any viewport's display mode settings ask for a shadow mode other than
        /// None. It returns false when there are no viewports.
        /// </summary>
        internal bool AnyViewportHasShadow()
        {
            for (int i = 0; i < Viewports.Count; i++)
            {
                if (GetDisplayModeSettings(Viewports[i].DisplayMode).ShadowMode != shadowType.None)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Prepares entities for every display mode currently in use. The semi-transparent pass
        /// runs before silhouette preprocessing when both are needed.
        /// </summary>
        internal void PrepareEntitiesForDisplay()
        {
            if (HasSemiTransparentViewport())
            {
                Entities.ProcessSemiTransparent();
            }
            if (HasHiddenLinesViewport())
            {
                HiddenLinesView.ProcessSilhouettesRecursive(Entities.baseList, new PreProcessSilhouettesParams { Parents = null, Blocks = blockDictionary });
            }
        }

        /// <summary>
        /// Runs after a viewport leaves the display mode prevDisplayType. If no viewport still uses
        /// the semi-transparent or hidden-lines mode, the related entity preprocessing is run once
        /// more for the mode just left.
        /// </summary>
        internal void ApplyDisplayMode(displayType prevDisplayType)
        {
            // Returns without doing anything while blocks is null, so this can be called before
            // any model data exists.
            if (blocks == null)
                return;

            // The semi-transparent reprocessing applies only when no remaining viewport needs the
            // pass. In that case it runs only if the previous mode did need it under
            // AccurateTransparency.
            if (!HasSemiTransparentViewport())
            {
                if (AccurateTransparency && NeedsSemiTransparentPass(prevDisplayType))
                {
                    Entities.ProcessSemiTransparent();
                }
            }

            // The silhouettes are processed again only when hidden lines was the mode just left
            // and no viewport still shows hidden lines.
            if (!HasHiddenLinesViewport())
            {
                if (prevDisplayType == displayType.HiddenLines)
                {
                    // This passes Entities itself, whereas PrepareEntitiesForDisplay passes
                    // Entities.baseList.
                    HiddenLinesView.ProcessSilhouettesRecursive(Entities, new PreProcessSilhouettesParams { Parents = null, Blocks = blockDictionary });
                }
            }
        }

        /// <summary>
        /// Decides whether a viewport in the given display mode needs the semi-transparent entity
        /// pass. HasSemiTransparentViewport and ApplyDisplayMode share this rule so the two stay
        /// consistent.
        /// </summary>
        private bool NeedsSemiTransparentPass(displayType prevDisplayType)
        {
            // Wireframe never needs the semi-transparent pass. Hidden lines needs it only when its
            // colour method is not UseWireframeColor. Every other display mode always needs it.
            return
                prevDisplayType != displayType.Wireframe &&
                (prevDisplayType != displayType.HiddenLines || hiddenLinesSettings.ColorMethod != hiddenLinesColorMethodType.UseWireframeColor);
        }

        /// <summary>
        /// Linear scan over Viewports. It returns false when the collection is empty.
        /// </summary>
        private bool HasHiddenLinesViewport()
        {
            foreach (Viewport viewport in Viewports)
            {
                if (viewport.DisplayMode == displayType.HiddenLines)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// True only when AccurateTransparency is on and at least one viewport's display mode needs
        /// the semi-transparent pass. When AccurateTransparency is off, the result is always false
        /// regardless of the viewports.
        /// </summary>
        private bool HasSemiTransparentViewport()
        {
            if (AccurateTransparency)
            {
                foreach (Viewport viewport in Viewports)
                {
                    if (NeedsSemiTransparentPass(viewport.DisplayMode))
                        return true;
                }
            }

            return false;
        }

        #region BorderSettings
        /// <summary>
        /// Border settings.
        /// </summary>
        [Description("Border settings.")]
        [System.ComponentModel.Category("ViewportLayout")]
        public BorderSettings ViewportBorder
        {
            get { return (BorderSettings)GetValue(ViewportBorderProperty); }
            set { SetCurrentValue(ViewportBorderProperty, value); }
        }

        /// <summary>
        /// Change callback for ViewportBorderProperty. It keeps borderSettings in step with the
        /// property and moves the logical child from the old value to the new one.
        /// </summary>
        static void OnViewportBorderChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (BorderSettings)e.NewValue;

            cntr.borderSettings = newValue;

            // The previous settings object is detached from the logical tree so that only one
            // border object stays parented to the control.
            if (e.OldValue != null)
                cntr.RemoveLogicalChild(e.OldValue);

            cntr.AddLogicalChild(e.NewValue);

            // A null border is stored and added as a logical child, but it gets no handler, no
            // border compile and no refresh.
            if (newValue != null)
            {
                // This subscribes a new lambda on every assignment. Assigning the same settings
                // object twice therefore subscribes it twice.
                newValue.PropertyChanged += (sender, args) => cntr.Cntr_BorderSettingsPropertyChanged(sender, args);

                // Borders are compiled before the layout update and repaint so that the new
                // settings are drawn.
                cntr.CompileBorders();
                cntr.UpdateViewportLayout();
                if (cntr.AutoRefresh)
                    cntr.Invalidate();
            }
        }

        /// <summary>
        /// Routed-event entry point. It forwards a border change to the control that raised it, and
        /// does nothing when the source is null.
        /// </summary>
        static void RouteBorderSettingsChanged(object sender, devDept.Graphics.UIRoutedEventArgs args)
        {
            var viewportLayout = (ViewportLayout)args.Source;
            if (viewportLayout != null)
                viewportLayout.Cntr_BorderSettingsPropertyChanged(sender, args);
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsViewportBorderChanged()
        {
            return borderSettings.IsCustomized();
        }

        // Resets Property to default value.
        internal void ResetViewportBorder()
        {
            // Reset replaces the field directly, bypassing the dependency property, so no
            // logical-child or handler bookkeeping happens here.
            borderSettings = new BorderSettings();
            CompileBorders();
            UpdateViewportLayout();
        }
        #endregion

        #region DesignerState

        #region Backface
        /// <summary>
        /// Backface color, shared by all viewports.
        /// </summary>
        [Category("ViewportLayout")]
        [Description("Backface color, shared by all viewports.")]
        public BackfaceSettings Backface
        {
            get { return backfaceSettings; }
            set
            {
                backfaceSettings = value;
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsBackfaceChanged()
        {
            // The default backface uses the custom colour method with LightGreen. Either one
            // differing counts as changed, and ResetBackface must build the same pair.
            return Backface.ColorMethod != backfaceColorMethodType.UseCustomColor || Backface.Color != Color.LightGreen;
        }

        // Resets Property to default value.
        internal void ResetBackface()
        {
            backfaceSettings = new BackfaceSettings(backfaceColorMethodType.UseCustomColor, Color.LightGreen);
            UpdateViewportLayout();
        }
        #endregion

        #region Selection
        /// <summary>
        /// Color of selected entities, shared by all viewports.
        /// </summary>
        [Category("ViewportLayout - Selection")]
        [Description("Color of selected entities, shared by all viewports.")]
        public Color SelectionColor
        {
            get { return (Color)GetValue(SelectionColorProperty); }
            set { SetCurrentValue(SelectionColorProperty, value); }
        }

        static void OnSelectionColorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (Color)e.NewValue;

            cntr.selectionColor = newValue;
            // Selection colour must be fully opaque. Any alpha below 255 throws, and that happens
            // after the field has already been assigned.
            if (cntr.selectionColor.A < 255)
                throw new EyeshotException(Localization.GetString("ExSelectionColorAlphaChannel"));
            if (cntr.AutoRefresh)
                cntr.Invalidate();
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsSelectionColorChanged()
        {
            // Return true if property needs to be serialized
            return selectionColor != Color.Gold;
        }

        // Resets Property to default value.
        internal void ResetSelectionColor()
        {
            // Reset writes the field only. The dependency property and the display are not
            // refreshed here.
            selectionColor = Color.Gold;
        }

        private static Color DefaultSelectionColorDynamic()
        {
            return Color.OrangeRed;
        }

        /// <summary>
        /// Color of dynamic selection, shared by all viewports.
        /// </summary>
        [Category("ViewportLayout - Selection")]
        [Description("Color of dynamic selection, shared by all viewports.")]
        public Color SelectionColorDynamic
        {
            get { return (Color)GetValue(SelectionColorDynamicProperty); }
            set { SetCurrentValue(SelectionColorDynamicProperty, value); }
        }

        static void OnSelectionColorDynamicChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (Color)e.NewValue;

            cntr.selectionColorDynamic = newValue;
            // Dynamic selection colour must be fully opaque, with alpha 255. Lower values throw
            // after the field has been assigned.
            if (cntr.selectionColorDynamic.A < 255)
                throw new EyeshotException(Localization.GetString("ExSelectionColorDynamicAlphaChannel"));

            if (cntr.AutoRefresh)
                cntr.Invalidate();
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsSelectionColorDynamicChanged()
        {
            return selectionColorDynamic != DefaultSelectionColorDynamic();
        }

        // Resets Property to default value.
        internal void ResetSelectionColorDynamic()
        {
            selectionColorDynamic = DefaultSelectionColorDynamic();
        }

        /// <summary>
        /// Line weight scale factor for selected entities, shared by all viewports.
        /// </summary>
        [Category("ViewportLayout - Selection")]
        [Description("Line weight scale factor for selected entities, shared by all viewports.")]
        public float SelectionLineWeightScaleFactor
        {
            get { return ((float)GetValue(SelectionLineWeightScaleFactorProperty)); }
            set { SetCurrentValue(SelectionLineWeightScaleFactorProperty, value); }
        }

        static void OnSelectionLineWeightScaleFactorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (float)e.NewValue;

            cntr.selectionLineWeightScaleFactor = newValue;
            // The scale factor must be strictly positive. Zero or a negative value throws after
            // the field has been assigned.
            if (cntr.selectionLineWeightScaleFactor <= 0)
                throw new EyeshotException(Localization.GetString("ExSelectionLineWeightScaleFactor>0"));

            if (cntr.AutoRefresh)
                cntr.Invalidate();
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsSelectionLineWeightScaleFactorChanged()
        {
            // Return true if property needs to be serialized
            return SelectionLineWeightScaleFactor != 1;
        }

        // Resets Property to default value.
        internal void ResetSelectionLineWeightScaleFactor()
        {
            // This goes through the property, so the change callback and its positivity check run.
            // The value 1 passes that check.
            SelectionLineWeightScaleFactor = 1;
        }
        #endregion

        #region Symbols
        public Color ForceSymbolColor
        {
            get { return forceSymbolColor; }
            set { forceSymbolColor = value; }
        }
        
        // Needed to avoid serialization of base members set to their default value.
        private bool IsForceSymbolColorChanged()
        {
            // Each symbol colour has a fixed default: Magenta for force, Cyan for pressure,
            // CornflowerBlue for punctual force and Green for restraint. Each changed check must
            // match its reset.
            return forceSymbolColor != Color.Magenta;
        }

        // Resets Property to default value.
        internal void ResetForceSymbolColor()
        {
            forceSymbolColor = Color.Magenta;
        }

        public Color PressureSymbolColor
        {
            get { return pressureSymbolColor; }
            set { pressureSymbolColor = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsPressureSymbolColorChanged()
        {
            return pressureSymbolColor != Color.Cyan;
        }

        // Resets Property to default value.
        internal void ResetPressureSymbolColor()
        {
            pressureSymbolColor = Color.Cyan;
        }

        public Color PunctualForceSymbolColor
        {
            get { return punctualForceSymbolColor; }
            set { punctualForceSymbolColor = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsPunctualForceSymbolColorChanged()
        {
            return punctualForceSymbolColor != Color.CornflowerBlue;
        }

        // Resets Property to default value.
        internal void ResetPunctualForceSymbolColor()
        {
            punctualForceSymbolColor = Color.CornflowerBlue;
        }

        public Color RestraintSymbolColor
        {
            get { return restraintSymbolColor; }
            set { restraintSymbolColor = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsRestraintSymbolColorChanged()
        {
            return restraintSymbolColor != Color.Green;
        }

        // Resets Property to default value.
        internal void ResetRestraintSymbolColor()
        {
            restraintSymbolColor = Color.Green;
        }
        #endregion
        #endregion

        #region DisplayMode

        #region Wireframe

        [Category("ViewportLayout - Display Settings")]
        [Description("Display Settings for Wireframe mode, shared by all viewports.")]
        public DisplayModeSettings Wireframe
        {
            get { return wireframeSettings; }
            set
            {
                wireframeSettings = value;
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsWireframeChanged()
        {
            // Compared with a freshly constructed default, so this depends on
            // DisplayModeSettings.Equals comparing by value.
            return !wireframeSettings.Equals(CreateDefaultWireframeSettings());
        }

        // Resets Property to default value.
        internal void ResetWireframe()
        {
            // Assigning through the property already updates the layout, so the layout update
            // below runs a second time.
            Wireframe = CreateDefaultWireframeSettings();
            UpdateViewportLayout();
        }

        private static DisplayModeSettings CreateDefaultWireframeSettings()
        {
            return new DisplayModeSettings();
        }
        #endregion

        #region Shaded

        private static DisplayModeSettingsShaded CreateDefaultShadedSettings()
        {
            return new DisplayModeSettingsShaded();
        }

        [Category("ViewportLayout - Display Settings")]
        [Description("Display Settings for Shaded mode, shared by all viewports.")]
        public DisplayModeSettingsShaded Shaded
        {
            get { return shadedSettings; }
            set
            {
                shadedSettings = value;
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsShadedChanged()
        {
            // Depends on DisplayModeSettingsShaded.Equals comparing values against a new default
            // instance.
            return !shadedSettings.Equals(CreateDefaultShadedSettings());
        }

        // Resets Property to default value.
        internal void ResetShaded()
        {
            Shaded = CreateDefaultShadedSettings();
            UpdateViewportLayout();
        }
        #endregion

        #region Flat

        static DisplayModeSettingsFlat CreateDefaultFlatSettings()
        {
            return new DisplayModeSettingsFlat();
        }

        [Category("ViewportLayout - Display Settings")]
        [Description("Display Settings for Flat mode, shared by all viewports.")]
        public DisplayModeSettingsFlat Flat
        {
            get { return flatSettings; }
            set
            {
                flatSettings = value;
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsFlatChanged()
        {
            // Depends on DisplayModeSettingsFlat.Equals comparing values against a new default
            // instance.
            return !flatSettings.Equals(CreateDefaultFlatSettings());
        }

        // Resets Property to default value.
        internal void ResetFlat()
        {
            Flat = CreateDefaultFlatSettings();
            UpdateViewportLayout();
        }

        #endregion

        #region Rendered
        private static DisplayModeSettingsRendered CreateDefaultRenderedSettings()
        {
            return new DisplayModeSettingsRendered();
        }

        [Category("ViewportLayout - Display Settings")]
        [Description("Display Settings for Rendered mode, shared by all viewports.")]
        public DisplayModeSettingsRendered Rendered
        {
            get { return renderedSettings; }
            set
            {
                renderedSettings = value;
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsRenderedChanged()
        {
            // Depends on DisplayModeSettingsRendered.Equals comparing values against a new default
            // instance.
            return !Rendered.Equals(CreateDefaultRenderedSettings());
        }

        // Resets Property to default value.
        internal void ResetRendered()
        {
            Rendered = CreateDefaultRenderedSettings();
            UpdateViewportLayout();
        }
        #endregion

        #region Orientation

        [Category("ViewportLayout")]
        [Description("Coordinate system orientation mode.")]
        public orientationType OrientationMode
        {
            get { return orientationType; }
            set 
            {
                // The change is captured before the field is overwritten. Camera rotation and view
                // cube recompilation run only on a real change, so setting the same value again
                // does not rotate the camera twice.
                bool changed = orientationType != value;
                orientationType = value; 

                // With no viewports there is nothing to rotate or recompile, but the new mode is
                // still stored above.
                if (Viewports.Count == 0)
                    return;

                // Shader-based rendering needs the vertical axis prepared for the new orientation
                // before render data is rebuilt below.
                if (renderContext != null && renderContext.ShadersSupported)
                    PrepareVerticalAxisForShaders();

                // Only in design mode are existing cameras rotated so the view keeps its look
                // across the axis swap. At run time the cameras are left as they are.
                if (IsDesignMode() && changed)
                {
                    Quaternion q;
                    switch (orientationType)
                    {
                        // Any unlisted orientation falls through to the ZUp case and gets the same
                        // +90 degree rotation about X.
                        default:
                        case orientationType.ZUp:
                            // Switching to ZUp pre-multiplies each camera rotation by +90 degrees
                            // about X. Switching to YUp uses -90 degrees, so toggling the mode
                            // back and forth cancels out.
                            q = new Quaternion(Vector3D.AxisX, 90);
                            break;
                        case orientationType.YUp:
                            q = new Quaternion(Vector3D.AxisX, -90);
                            break;
                    }
                    foreach (Viewport viewport in Viewports)
                        viewport.Camera.Rotation = q * viewport.Camera.Rotation;
                }

                // Render data is rebuilt after the orientation and camera updates so it reflects
                // the new vertical axis.
                RebuildRenderData();

                foreach (Viewport viewport in Viewports)
                {
                    // The view cube is recompiled only on a real change and only once a render
                    // context exists, because compiling needs it.
                    if (viewport.viewCubeIcon != null && changed && renderContext != null)
                        viewport.viewCubeIcon.ResetAndCompile(viewport, new CompileParams(this), new RegenParams(blocks), OrientationMode);
                }

                if (IsDesignMode())
                    UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsOrientationModeChanged()
        {
            // Return true if property needs to be serialized
            return orientationType != orientationType.YUp;
        }

        // Resets Property to default value.
        internal void ResetOrientationMode()
        {
            // This assigns the field directly rather than going through the setter, so cameras are
            // not rotated and the view cube is not recompiled on reset.
            orientationType = orientationType.YUp;
            RebuildRenderData();
            UpdateViewportLayout();
        }
        #endregion 

        #region OverlayText
        [Description("Frame per second rate text visibility status.")]
        [Category("ViewportLayout")]
        public bool ShowFps
        {
            get { return showFps; }
            set { showFps = value; UpdateViewportLayout(); }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsShowFpsEnabled()
        {
            // Serialized only when true, since false is the default.
            return showFps;
        }

        // Resets Property to default value.
        internal void ResetShowFps()
        {
            showFps = false;
            UpdateViewportLayout();
        }
        #endregion
        #endregion // DisplayMode

        #region Units
        public linearUnitsType Units
        {
            get { return (linearUnitsType)GetValue(UnitsProperty); }
            set
            {
                SetCurrentValue(UnitsProperty, value);
            }
        }

        /// <summary>
        /// Coercion callback for UnitsProperty. It runs before OnUnitsChanged, so the units field
        /// only ever receives coerced values.
        /// </summary>
        private static object CoerceUnits(System.Windows.DependencyObject d, object baseValue)
        {
            var val = (linearUnitsType)baseValue;

            // Custom is coerced to NoUnits, so Units can never hold Custom. Setting Custom reads
            // back as NoUnits.
            if (val == linearUnitsType.Custom)
                return linearUnitsType.NoUnits;
             
            return val;
        }

        /// <summary>
        /// Mirrors the dependency property into the units field, which the serialization check and
        /// reset read.
        /// </summary>
        static void OnUnitsChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (linearUnitsType)e.NewValue;
            
            cntr.units = newValue;
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsUnitsChanged()
        {
            // Meters is the default, matching ResetUnits.
            return units != linearUnitsType.Meters;
        }

        // Resets Property to default value.
        internal void ResetUnits()
        {
            // Reset writes the field only and leaves the dependency property value unchanged.
            units = linearUnitsType.Meters;
        }
        #endregion // Units

        #region WaitCursor
        [Description("Wait cursor mode. Controls if and when the wait cursor is displayed.")]
        [Category("ViewportLayout")]
        public waitCursorType WaitCursorMode
        {
            get { return waitCursorMode; }
            set { waitCursorMode = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsWaitCursorModeChanged()
        {
            // The default is RegenAndBoundingBox.
            return waitCursorMode != waitCursorType.RegenAndBoundingBox;
        }

        // Resets Property to default value.
        internal void ResetWaitCursorMode()
        {
            waitCursorMode = waitCursorType.RegenAndBoundingBox;
        }
        #endregion // WaitCursor

        #region Initialization
        [Category("ViewportLayout - Initialization")]
        [Description("If true, OpenGL accelerated hardware modes are requested during viewport initialization. Set to false if the OpenGL hardware acceleration causes display problems.")]
        public bool AskForHardwareAcceleration
        {
            get { return designerState.askForHwAcc; }
            set { designerState.askForHwAcc = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsAskForHardwareAccelerationChanged()
        {
            return designerState.askForHwAcc != DefaultAskForHardwareAcceleration();
        }

        // Resets Property to default value.
        internal void ResetAskForHardwareAcceleration()
        {
            designerState.askForHwAcc = DefaultAskForHardwareAcceleration();
        }

        private static bool DefaultAskForHardwareAcceleration()
        {
            // The default asks for hardware acceleration everywhere except on a virtual machine.
            // The default is therefore machine-dependent, and serialization compares against the
            // value for the current machine.
            return !ControlData.IsVirtualMachine();
        }

        [Category("ViewportLayout - Initialization")]
        [Description("Asks for the Direct3D feature level 9_3.")]
        public bool AskForDirect3DLevel9_3
        {
            get { return designerState.askForLevel9_3; }
            set { designerState.askForLevel9_3 = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsAskForDirect3DFeatureLevelChanged()
        {
            // Serialized only when true, since false is the default that reset restores.
            return designerState.askForLevel9_3;
        }

        // Resets Property to default value.
        internal void ResetAskForDirect3DFeatureLevel()
        {
            designerState.askForLevel9_3 = false;
        }

        [Category("ViewportLayout - Initialization")]
        [Description("If true, Full Screen Anti-Aliasing modes are requested during viewport initialization. The number of samples can be set with the AntiAliasingSamples property.")]
        public bool AskForAntiAliasing
        {
            get { return designerState.askForAntiAliasing; }
            set { designerState.askForAntiAliasing = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsAskForAntiAliasingEnabled()
        {
            // Serialized only when true, since false is the default.
            return designerState.askForAntiAliasing;
        }

        // Resets Property to default value.
        internal void ResetAskForAntiAliasing()
        {
            designerState.askForAntiAliasing = false;
        }

        [Category("ViewportLayout")]
        [Description("Gets or sets a value indicating if full screen anti-aliasing is enabled. Available only if AskForAntiAliasing property is set to true in the constructor.")]
        public bool AntiAliasing
        {
            get { return designerState.AntiAliasing; }
            set 
            { 
                designerState.AntiAliasing = value;
                // Anti-aliasing is updated and the viewport resize logic is rerun only when a
                // render context exists. Before that, only the stored flag changes.
                if(renderContext != null)
                {
                    renderContext.UpdateAntialiasing();
                    OnViewportResized();
                }
                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsAntiAliasingEnabled()
        {
            return AntiAliasing;
        }

        // Resets Property to default value.
        internal void ResetAntiAliasing()
        {
            // This goes through the property, so it also updates the layout, and the layout update
            // below runs twice.
            AntiAliasing = false;
            UpdateViewportLayout();
        }

        [Category("ViewportLayout - Initialization")]
        [Description("Gets or sets the number of desired samples for Full Screen Anti-Aliasing. The Full Screen Anti-alasing can be set with the AskForAntiAliasing property.")]
        public antialiasingSamplesNumberType AntiAliasingSamples
        {
            get { return designerState.antialiasingSamples; }
            set { designerState.antialiasingSamples = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsAntiAliasingSamplesChanged()
        {
            // The default sample count is Four, which matches ResetAntiAliasingSamples.
            return AntiAliasingSamples != antialiasingSamplesNumberType.Four;
        }

        // Resets Property to default value.
        private void ResetAntiAliasingSamples()
        {
            AntiAliasingSamples = antialiasingSamplesNumberType.Four;
        }
        #endregion //  Initialization

        #region OpenGL
        /// <summary>
        /// The company responsible for this GL implementation. This name does not change from release to release.
        /// </summary>
        [Category("ViewportLayout - OpenGL")]
        [Description("The company responsible for this GL implementation. This name does not change from release to release.")]
        public string RendererVendor
        {
            
            get 
            {
                // Direct3D exposes no vendor string, so an empty string is returned. The cast to
                // OglRenderContext below is reached only for non-Direct3D contexts.
                if (renderContext.IsDirect3D)
                    return string.Empty;

                return ((OglRenderContext)renderContext).OpenglVendor;
            }
        }

        /// <summary>
        /// Gets the version of Shader Language.
        /// </summary>
        [Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Version ShadingLanguageVersion
        {
            get 
            {
                // Under Direct3D this returns an empty Version object instead of null, so callers
                // can compare it without a null check.
                if (renderContext.IsDirect3D)
                    return new Version();

                return ((OglRenderContext)renderContext).ShadingLanguageVersion;
            }
        }

        /// <summary>
        /// Gets the list of supported OpenGL extensions (Read Only).
        /// </summary>
        [Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string OpenglExtensions
        {
            get
            {
                // Under Direct3D this returns an empty string, so the OpenGL-specific cast is
                // never attempted.
                if (renderContext.IsDirect3D)
                    return string.Empty;

                return ((OglRenderContext)renderContext).OpenglExtensions;
            }
        }
        #endregion // OpenGL

        #region Graphics
        /// <summary>
        /// The maximum texture size allowed on current OpenGL implementation (in pixel).
        /// </summary>
        [Category("ViewportLayout - Graphics")]
        [Description("The maximum texture size allowed on current OpenGL implementation (in pixel).")]
        public int MaxTextureSize
        {
            // This reads renderContext without a null check, so it is meaningful only after the
            // render context exists.
            get { return renderContext.MaxTextureSize(); }
        }

        /// <summary>
        /// Name of the renderer. This name is typically specific to a particular configuration of a hardware platform. It does not change from release to release.
        /// </summary>
        [Category("ViewportLayout - Graphics")]
        [Description("Name of the renderer. This name is typically specific to a particular configuration of a hardware platform. It does not change from release to release.")]
        public string RendererName
        {
            // Trailing NUL characters are stripped because the renderer name can arrive padded
            // with them.
            get { return renderContext.RendererName.TrimEnd('\0'); }
        }

        /// <summary>
        /// Renderer version.
        /// </summary>
        [Category("ViewportLayout - Graphics")]
        [Description("Renderer version.")]
        public Version RendererVersion
        {
            get { return renderContext.RendererVersion; }
        }
        #endregion // Graphics

        #region Performance
        /// <summary>
        /// If true, entities with a size on screen less than SmallSize are not drawn.
        /// </summary>
        [Category("ViewportLayout - Performance")]
        [Description("If true, entities with a size on screen less than SmallSize are not drawn.")]
        public bool HideSmall
        {
            get { return hideSmall; }
            set { hideSmall = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsHideSmallEnabled()
        {
            // Serialized only when true, since false is the default.
            return hideSmall;
        }

        // Resets Property to default value.
        internal void ResetHideSmall()
        {
            hideSmall = false;
        }

        /// <summary>
        /// The minium acceptable framerate for dynamic movements.
        /// </summary>
        [Category("ViewportLayout - Performance")]
        [Description("The minium acceptable framerate for dynamic movements.")]
        public int MinimumFramerate
        {
            get { return minimumFramerate; }
            set 
            { 
                // The field is stored before UpdateFrameTimeLimit runs because that method reads
                // it back. Reversing the two lines would compute the budget from the old frame
                // rate.
                minimumFramerate = value;
                UpdateFrameTimeLimit();
            }
        }

        /// <summary>
        /// Recomputes the per-regen time budget from MinimumFramerate. Call it whenever
        /// minimumFramerate changes, because maxTimeOfARegen is not derived again anywhere else in
        /// this class.
        /// </summary>
        private void UpdateFrameTimeLimit()
        {
            // A zero minimum frame rate means no time limit, so the budget becomes double.MaxValue
            // and the division by zero is never reached. Otherwise the budget is in milliseconds
            // per frame: 10 fps gives 1000.0 / 10 = 100 ms, and 25 fps gives 40 ms. A negative
            // value is not rejected and yields a negative budget.
            maxTimeOfARegen = minimumFramerate == 0 ? double.MaxValue : 1000.0 / MinimumFramerate;
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsMinimumFramerateChanged()
        {
            // The default is 10 fps, which gives a 100 ms regen budget.
            return MinimumFramerate != DefaultMinimumFramerate();
        }

        // Resets Property to default value.
        internal void ResetMinimumFramerate()
        {
            // This goes through the property so that the frame time budget is recomputed.
            MinimumFramerate = DefaultMinimumFramerate();
        }

        private static int DefaultMinimumFramerate()
        {
            return 10;
        }

        /// <summary>
        /// Gets or sets the maximum number of pattern repetitions allowed between two vertices of a curve.
        /// </summary>
        [Category("ViewportLayout - Performance")]
        [Description("Gets or sets the maximum number of pattern repetitions allowed between two vertices of a curve.")]
        public int MaxPatternRepetitions
        {
            get { return maxPatternRepetitions; }
            set { maxPatternRepetitions = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsMaxPatternRepetitionsChanged()
        {
            // The default is 1000 repetitions.
            return MaxPatternRepetitions != DefaultMaxPatternRepetitions();
        }

        // Resets Property to default value.
        internal void ResetMaxPatternRepetitions()
        {
            MaxPatternRepetitions = DefaultMaxPatternRepetitions();
        }

        private static int DefaultMaxPatternRepetitions()
        {
            return 1000;
        }

        /// <summary>
        /// Gets or sets the size (in pixel) of small entities.
        /// </summary>
        [Category("ViewportLayout - Performance")]
        [Description("Gets or sets the size (in pixel) of small entities.")]
        public int SmallSize
        {
            get { return smallDim; }
            set { smallDim = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsSmallSizeChanged()
        {
            // The default small-entity size is 10 pixels, and ResetSmallSize must use the same
            // value.
            return smallDim != 10;
        }

        // Resets Property to default value.
        internal void ResetSmallSize()
        {
            smallDim = 10;
        }

        /// <summary>
        /// Gets or sets the modality used by IsInFrustum() method.
        /// </summary>
        [Category("ViewportLayout - Performance")]
        [Description("Gets or sets the modality used by IsInFrustum() method.")]
        public Camera.perspectiveFitType IsInFrustumMode
        {
            get { return isInFrustumMode; }
            set { isInFrustumMode = value; }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsInFrustumModeChanged()
        {
            // The default mode is Quick.
            return isInFrustumMode != Camera.perspectiveFitType.Quick;
        }

        // Resets Property to default value.
        internal void ResetInFrustumMode()
        {
            isInFrustumMode = Camera.perspectiveFitType.Quick;
        }
        #endregion // Performance

        #region DefaultColor
        /// <summary>
        /// Default color for top entities with ByParent ColorMethod.
        /// </summary>
        [Category("ViewportLayout - Display Settings")]
        [Description("Default color for top entities with ByParent ColorMethod.")]
        public Color DefaultColor
        {
            get { return (Color)GetValue(DefaultColorProperty); }
            set { SetCurrentValue(DefaultColorProperty, value); }
        }

        static void OnDefaultColorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ViewportLayout cntr = (ViewportLayout)d;
            var newValue = (Color)e.NewValue;

            cntr.defaultColor = newValue;
            if (cntr.AutoRefresh)
                cntr.Invalidate();
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsDefaultColorChanged()
        {
            // The comparison uses ToArgb so that a colour with the same ARGB as Black but a
            // different name, or an unnamed one, still counts as the default.
            return defaultColor.ToArgb() != Color.Black.ToArgb();
        }

        // Resets Property to default value.
        internal void ResetDefaultColor()
        {
            defaultColor = Color.Black;
        }
        #endregion

        #region HiddenLines settings
        /// <summary>
        /// Hidden Lines settings.
        /// </summary>
        [Category("ViewportLayout - Display Settings")]
        [Description("Hidden Lines settings.")]
        public HiddenLinesSettings HiddenLines
        {
            get { return hiddenLinesSettings; }
            set
            {
                hiddenLinesSettings = value;

                // User interface elements are compiled only once a render context exists. Before
                // that, only the layout is updated.
                if (renderContext != null)
                    CompileUserInterfaceElements();

                UpdateViewportLayout();
            }
        }

        // Needed to avoid serialization of base members set to their default value.
        private bool IsHiddenLinesChanged()
        {
            // Depends on HiddenLinesSettings.Equals comparing values against a new default
            // instance.
            return !hiddenLinesSettings.Equals(CreateDefaultHiddenLinesSettings());
        }

        // Resets Property to default value.
        internal void ResetHiddenLines()
        {
            // Reset calls CompileUserInterfaceElements without the renderContext check that the
            // setter makes.
            hiddenLinesSettings = CreateDefaultHiddenLinesSettings();
            CompileUserInterfaceElements();
            UpdateViewportLayout();
        }

        private static HiddenLinesSettings CreateDefaultHiddenLinesSettings()
        {
            return new HiddenLinesSettings();
        }
        #endregion

        /// <summary>
        /// Handles every viewport toolbar button. changeFlagFromToolbar stays true for the whole
        /// handler so that code reacting to the ActionMode change can tell the change came from the
        /// toolbar.
        /// </summary>
        internal void OnToolBarButtonClick(object sender, EventArgs e)
        {
            changeFlagFromToolbar = true;

            // Mode buttons (zoom window, magnifier, zoom, pan, rotate) set ActionMode when pushed.
            // One-shot buttons (zoom fit, home) act immediately and complete the click themselves.
            bool isModeButton = false;
            // This stays None for a released mode button, so that case falls to ClickCompleted
            // rather than setting a mode.
            actionType actionMode = actionType.None;

            ToolBarButton button = (ToolBarButton)sender;
            if (button is ZoomWindowToolBarButton)
            {
                if (button.GetState() == ToolBarButton.eState.Pushed)
                {
                    actionMode = actionType.ZoomWindow;
                }

                isModeButton = true;
            }
            else if (button is MagnifyingGlassToolBarButton)
            {
                if (button.GetState() == ToolBarButton.eState.Pushed)
                {
                    actionMode = actionType.MagnifyingGlass;
                }

                isModeButton = true;
            }
            else if (button is ZoomToolBarButton)
            {
                // When Zoom is disabled the button is not treated as a mode button, so nothing
                // happens and the click is not completed. Pan and Rotate below follow the same
                // rule.
                if (Zoom.Enabled)
                {
                    if (button.GetState() == ToolBarButton.eState.Pushed)
                    {
                        actionMode = actionType.Zoom;
                    }

                    isModeButton = true;
                }
            }
            else if (button is PanToolBarButton)
            {
                if (Pan.Enabled)
                {
                    if (button.GetState() == ToolBarButton.eState.Pushed)
                    {
                        actionMode = actionType.Pan;
                    }

                    isModeButton = true;
                }
            }
            else if (button is RotateToolBarButton)
            {
                if (Rotate.Enabled)
                {
                    if (button.GetState() == ToolBarButton.eState.Pushed)
                    {
                        actionMode = actionType.Rotate;
                    }

                    isModeButton = true;
                }
            }
            else if (button is ZoomFitToolBarButton)
            {
                if (button.GetState() == ToolBarButton.eState.Pushed)
                {
                    ZoomFit();
                    button.toolBar.ClickCompleted(this);
                }
            }
            else if (button is HomeToolBarButton)
            {
                if (button.GetState() == ToolBarButton.eState.Pushed)
                {
                    // Goes back to the active viewport's initial view, animated when AnimateCamera
                    // is set.
                    SetView(Viewports[ActiveViewport].InitialView, true, AnimateCamera);
                    button.toolBar.ClickCompleted(this);
                }
            }

            // A pushed mode button switches ActionMode. A released one only notifies the toolbar
            // that the click completed.
            if (isModeButton)
            {
                if (button.GetState() == ToolBarButton.eState.Pushed)
                    ActionMode = actionMode;
                else
                    button.toolBar.ClickCompleted(this);
            }

            // Cleared only on normal exit. An exception above leaves the flag set to true.
            changeFlagFromToolbar = false;
        }

    }
}
