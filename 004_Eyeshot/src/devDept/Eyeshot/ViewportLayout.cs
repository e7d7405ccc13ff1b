using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Runtime.CompilerServices;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Threading;
using System.Windows.Forms;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Labels;
using devDept.Eyeshot.Translators;
using devDept.Graphics;
using devDept.Geometry;
using devDept.Graphics.Shaders;
using devDept.Serialization;
using devDept.Diagnostic;


namespace devDept.Eyeshot
{
    public partial class ViewportLayout : ViewportLayoutBase
	{	
		/// <summary>
		/// Nested camera moves share one counter, so ActivatedView is raised only for the outermost
		/// start. Calls made while IgnoreActivateView is set do not increment the counter.
		/// </summary>
		internal void RaiseCameraMoveStarted(int viewportIndex)
		{			
			if (IgnoreActivateView)
				return;

			// The counter must be incremented before the check below. Otherwise a second
			// overlapping start would raise ActivatedView again.
			activationCounter++;

			if (activationCounter > 1)
				return;

			if (ActivatedView != null)
				ActivatedView(this, new CameraMoveEventArgs(viewportIndex));
		}

		/// <summary>
		/// This pairs with RaiseCameraMoveStarted. DeactivatedView is raised only when the counter
		/// drops back to zero or below, that is, when the last overlapping move ends.
		/// </summary>
		internal void RaiseCameraMoveEnded(int viewportIndex)
		{
			// The decrement happens even if IgnoreActivateView was set when the move started. In
			// that case the counter can go below zero.
			activationCounter--;

			if (activationCounter > 0)
				return;

			if (DeactivatedView != null)
				DeactivatedView(this, new CameraMoveEventArgs(viewportIndex));
		}
        
		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="dy">Vertical mouse movement (or wheel increment).</param>
		public virtual void ZoomCamera(int dy)
		{
			Viewports[ActiveViewport].ZoomCamera(dy);
		}

		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="dy">Vertical mouse movement (or wheel increment).</param>
		/// <param name="animate">If true the zoom operation will be animated.</param>
		public virtual void ZoomCamera(int dy, bool animate)
		{
			Viewports[ActiveViewport].ZoomCamera(dy, animate);
		}


		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="mousePos">Mouse position.</param>
		/// <param name="dy">Vertical mouse movement (or wheel increment).</param>
		public virtual void ZoomCamera(Point mousePos, int dy)
		{
			Viewports[ActiveViewport].ZoomCamera(mousePos, dy);
		}

		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="mousePos">Mouse position.</param>
		/// <param name="dy">Vertical mouse movement (or wheel increment).</param>
		/// <param name="animate">If true the zoom operation will be animated.</param>
		public virtual void ZoomCamera(Point mousePos, int dy, bool animate)
		{
			Viewports[ActiveViewport].ZoomCamera(mousePos, dy, animate);
		}

		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="dy">Vertical mouse movement (or wheel) increment.</param>
		/// <param name="zoomSpeed">Zoom speed.</param>
		/// <remarks>CustomWarning: Using a zoom speed greater than 1.0 can generate strange results.</remarks>
		public virtual void ZoomCamera(int dy, double zoomSpeed)
		{
			Viewports[ActiveViewport].ZoomCamera(dy, zoomSpeed);
		}

		/// <summary>
		/// Zooms camera while keeping the target point fixed.
		/// </summary>
		/// <param name="dy">Vertical mouse movement (or wheel) increment.</param>
		/// <param name="zoomSpeed">Zoom speed.</param>
		/// <param name="animate">If true the zoom operation will be animated.</param>
		public virtual void ZoomCamera(int dy, double zoomSpeed, bool animate) 
		{
			Viewports[ActiveViewport].ZoomCamera(dy, zoomSpeed, animate);
		}

		/// <summary>
		/// Pans the view.
		/// </summary>
		/// <param name="from">First mouse position.</param>
		/// <param name="to">Second mouse position.</param>
		public virtual void PanCamera(Point from, Point to) 
		{
			Viewports[ActiveViewport].PanCamera(from, to);
		}

		/// <summary>
		/// Pans the view.
		/// </summary>
		/// <param name="from">First mouse position.</param>
		/// <param name="to">Second mouse position.</param>
		/// <param name="animate">If true the pan operation will be animated.</param>
		/// <remarks>[ShowCode]
		/// vplOne.PanCamera(new System.Drawing.Point(100, 100), new System.Drawing.Point(150, 200));[/ShowCode]</remarks>
		public virtual void PanCamera(Point from, Point to, bool animate) 
		{
			Viewports[ActiveViewport].PanCamera(from, to, animate);
		}

		/// <summary>
		/// Rotates camera by overlapping mouse positions to pseudo-sphere.
		/// </summary>
		/// <param name="dx">Horizontal mouse movement</param>
		/// <param name="dy">Vertical mouse movement</param>
		/// <remarks>[ShowCode]
		/// vplOne.RotateCamera(34, 56);[/ShowCode]</remarks>
		public virtual void RotateCamera(int dx, int dy)
		{
			Viewports[ActiveViewport].RotateCamera(dx, dy);
		}

		/// <summary>
		/// Rotates camera by overlapping mouse positions to pseudo-sphere.
		/// </summary>
		/// <param name="dx">Horizontal mouse movement</param>
		/// <param name="dy">Vertical mouse movement</param>
		/// <param name="animate">If true the rotation will be animated.</param>
		/// <remarks>[ShowCode]
		/// vplOne.RotateCamera(34, 56);[/ShowCode]</remarks>
		public virtual void RotateCamera(int dx, int dy, bool animate)
		{
			Viewports[ActiveViewport].RotateCamera(dx, dy, animate);
		}


		/// <summary>
		/// Rotates camera by overlapping mouse positions to pseudo-sphere.
		/// </summary>
		/// <param name="mousePos1">First mouse position.</param>
		/// <param name="mousePos2">Second mouse position.</param>
		/// <remarks>[ShowCode]
		/// vplOne.RotateCamera(new System.Drawing.Point(100, 100), new System.Drawing.Point(150, 200));[/ShowCode]</remarks>
		public virtual void RotateCamera(Point mousePos1, Point mousePos2)
		{
			Viewports[ActiveViewport].RotateCamera(mousePos1, mousePos2);
		}

		/// <summary>
		/// Rotates camera by overlapping 3D points to pseudo-sphere.
		/// </summary>
		/// <param name="last">First point.</param>
		/// <param name="current">Second point.</param>
		public virtual void RotateCamera(Vector3D last, Vector3D current)
		{
			RotateCamera(last, current, AnimateCamera);
		}

		/// <summary>
		/// Rotates camera by overlapping 3D points to pseudo-sphere.
		/// </summary>
		/// <param name="last">First point.</param>
		/// <param name="current">Second point.</param>
		/// <param name="animate">If true the rotation will be animated.</param>
		public virtual void RotateCamera(Vector3D last, Vector3D current, bool animate)
		{
			Viewports[ActiveViewport].RotateCamera(last, current, animate);
		}


		/// <summary>
		/// Rotates camera by axis and angle.
		/// </summary>
		/// <param name="axis">Rotation axis.</param>
		/// <param name="rotAngleInDegrees">Rotation angle.</param>
		/// <param name="trackBall">If true rotation around focus.</param>
		/// <remarks>[ShowCode]
		/// vplOne.RotateCamera(new Vector3D(34, 0, 0), 90, true)[/ShowCode]</remarks>
		public virtual void RotateCamera(Vector3D axis, double rotAngleInDegrees, bool trackBall)
		{
			RotateCamera(axis, rotAngleInDegrees, trackBall, AnimateCamera);
		}

		/// <summary>
		/// Rotates camera by axis and angle.
		/// </summary>
		/// <param name="axis">Rotation axis.</param>
		/// <param name="rotAngleInDegrees">Rotation angle.</param>
		/// <param name="trackBall">If true rotation around focus.</param>
		/// <param name="animate">If true the rotation will be animated.</param>
		/// <remarks>[ShowCode]
		/// vplOne.RotateCamera(new Vector3D(34, 0, 0), 90, true)[/ShowCode]</remarks>
		public virtual void RotateCamera(Vector3D axis, double rotAngleInDegrees, bool trackBall, bool animate)
		{
			Viewports[ActiveViewport].RotateCamera(axis, rotAngleInDegrees, trackBall, animate);
		}


		/// <summary>
		/// Sets camera location and target.
		/// </summary>
		/// <param name="location">Camera location in WCS.</param>
		/// <param name="target">Camera target in WCS.</param>
		public virtual void OrientCamera(Point3D location, Point3D target)
		{
			Viewports[ActiveViewport].OrientCamera(location, target);
		}

        /// <summary>
        /// Checks whether the magnifying glass action is selected but not yet active.
        /// </summary>
        internal bool IsMagnifyingGlassActive()
        {
            return ActionMode == actionType.MagnifyingGlass && !MagnifyingGlass.IsActive();
        }

		/// <summary>
		/// Actions in response to a mouse'button releasing.
		/// </summary>
		/// <param name="e">Mouse event.</param>
		internal void HandleMouseUp(MouseEventArgs e)
		{
			// An empty layout has no active viewport to act on.
			if( Viewports.Count == 0 )
				return;

			Viewport viewport;
			bool wasOverToolbarButton, done;

            MouseEventArgs mouseEventArgs = e;

		    // The possibly adjusted location is used only for MouseUpAction. Toolbars, entities
		    // and the handler receive the original e.
		    CheckLastMouseLocation(ActiveViewport, ref mouseEventArgs);


            viewport = Viewports[ActiveViewport];

			wasOverToolbarButton = false;
			// Every visible toolbar is offered the click, not only the first hit. The result is
			// ORed so that any click on a button suppresses MouseUpAction.
			foreach(ToolBar toolbar in viewport.ToolBars)
			{
				if (toolbar.Visible)
                    wasOverToolbarButton |= toolbar.OnClickButton(this, e, OnToolBarButtonClick);

			}
			
            if (waitFormContainer.IsActive() || backgroundWorker.IsBusy)
                wasOverToolbarButton |= waitFormContainer.OnClickButton(this, e);
			
			// Ending a zoom, pan or rotate replaces the normal mouse-up action for this release.
			if (IsZoomPanRotateRequested())
			{
				EndZoomPanRotate(viewport);
			}
			else
			{
				if(!wasOverToolbarButton)
                    MouseUpAction(mouseEventArgs);

				if (viewport.Navigation.IsNavigationButtonOn(lastButton, lastMousePosition))
					SetCursorHidden(false);
			}
			
			// lastButton is updated only after IsNavigationButtonOn has read the previous button.
			lastButton.Update(e.Button);

			

            // If the active entity reports that it handled the release, the final redraw is
            // skipped.
            done = false;
			// entity specific actions
			if (viewport.activeEntity != null)
                done = viewport.activeEntity.OnMouseUp(e, viewport);


            handler.OnMouseUp(e, viewport);
			
			// when releasing left button positions x and y at -1 in order to avoid involuntary selection
			if (e.Button == MouseButtons.Left)
			{
				// These -1 coordinates mark "no position", so a later event does not turn into an
				// unintended selection.
				mouse.X = -1;
				mouse.Y = -1;
				lastMouseLocation.X = -1;
				lastMouseLocation.Y = -1;
			}

			// regens small entities according to actual viewing frame
			if (!IsSelectByPickAction() && !IsSelectByBoxAction())
				CheckSmall(ActiveViewport);

			// Passing an empty rectangle to ClipCursor releases any cursor confinement set during
			// navigation.
			if (!cursorReleased)
				ClipCursor(Rectangle.Empty);

			// zoom anim finished
			if (!viewport.IsLastZoomPanRotate())
				AddTickHandlerToClosedZoomPanRotate(ActiveViewport);

			TrasparencyUpdate();

			if (ActionMode == actionType.MagnifyingGlass && MagnifyingGlass.IsActive())
				MagnifyingGlass.Deactivate(this, e.Location);

			// The viewport is redrawn only if no entity handled the release, no set-view animation
			// is running and the wheel context menu is not pending.
			if (!done && !Viewports[ActiveViewport].setViewAnimation.IsInProgress() && !mouseWheelContextMenu.IsRequested())
				RenderViewport(ActiveViewport);
			
        }


		/// <summary>
		/// This restores the action mode that was active before navigation and clears the busy
		/// state. A view is saved only if the camera actually moved, or a zoom window was
		/// completed.
		/// </summary>
		protected void EndZoomPanRotate(Viewport viewport)
		{
			// lastActionMode must be restored before the actionMode check below. That check then
			// also needs lastActionModeTemp to confirm a zoom window.
			ActionMode = lastActionMode;
			SetBusyAction(false);

            viewportIndexForRenderingStart = ActiveViewport;

			if (Moving || (actionMode == actionType.ZoomWindow && lastActionModeTemp == actionType.ZoomWindow))
			{
				if (!viewport.IsLastZoomPanRotate())
				{
					viewport.SavedViews.Save();
					AddTickHandlerToClosedZoomPanRotate(ActiveViewport);
				}
			}
		}

		/// <summary>
		/// Hides or shows the cursor during navigation.
		/// </summary>
		/// <param name="turnOn">True to hide the cursor.</param>
		private void SetCursorHidden(bool turnOn)
		{
			// The hidePanZoomCursorOn flag makes repeated calls with the same value do nothing, so
			// HideCursor is never called twice in a row.
			if (turnOn)
			{
                if (!hidePanZoomCursorOn)
				{
                    hidePanZoomCursorOn = true;

                    HideCursor(true);
				}
			}
			else
			{
                if (hidePanZoomCursorOn)
				{
                    hidePanZoomCursorOn = false;

                    HideCursor(false);
				}
			}
		}




		/// <summary>
		/// viewportIndexForRenderingStart limits painting to one viewport. It is reset to -1 after
		/// the swap so later paints cover all viewports.
		/// </summary>
		private void RenderViewport(int viewportIndex)
		{
			viewportIndexForRenderingStart = viewportIndex;
			PaintBackBuffer();
			SwapBuffers();
			viewportIndexForRenderingStart = -1;
		}

		/// <summary>
		/// Detects if ActionMode is SelectByPick.
		/// </summary>
		protected bool IsSelectByPickAction()
		{
            return actionMode == actionType.SelectByPick ||
                actionMode == actionType.SelectVisibleByPick ||
                actionMode == actionType.SelectVisibleByPickLabel ||
                actionMode == actionType.SelectVisibleByPickDynamic;
		}

		/// <summary>
		/// Detects if ActionMode is SelectByBox.
		/// </summary>
		protected bool IsSelectByBoxAction()
		{
            return actionMode == actionType.SelectByBox ||
                   actionMode == actionType.SelectVisibleByBox ||
                   actionMode == actionType.SelectByBoxEnclosed;
			
		}

		/// <summary>
		/// Detects if ActionMode is SelectByPolygon.
		/// </summary>
		protected bool IsSelectByPolygonAction()
		{
            return actionMode == actionType.SelectByPolygon ||
                actionMode == actionType.SelectByPolygonEnclosed ||
                actionMode == actionType.SelectVisibleByPolygon;
		}

		/// <summary>
		/// Checks if any of the entities contained is currently small.
		/// </summary>
		public void CheckSmall(int viewportIndex)
		{
			UpdateSmallEntities(viewportIndex, Entities.GetEntityList());
		}

		/// <summary>
		/// Checks if any of the entities contained is currently small.
		/// </summary>
		internal bool[] UpdateSmallEntities(int viewportIndex, IList<Entity> entityToCheck)
		{
            Viewport viewport = Viewports[viewportIndex];

            bool[] areSmall = null;

            int[] viewFrame = viewport.GetViewFrame();

            if (regenSmall)
            {
                double[] modelViewProj = viewport.Camera.GetModelViewProjectionMatrix(false);

				// An active entity-list transformation is combined into the matrix, so size tests
				// use the transformed positions.
				if (Entities.CurrentTransformation != null)
					modelViewProj = Utility.MultMatrixd(Entities.CurrentTransformation.MatrixAsVectorByColumn, modelViewProj);
				
                int smallestSizePixels = smallSize;

                var isSmallParams = new IsSmallParams { ModelViewProj = modelViewProj, ViewFrame = viewFrame, SmallSize = smallestSizePixels, RenderContext = renderContext };

			    // The per-viewport flags are sized for the current viewport count before they are
			    // indexed by viewportIndex.
			    EntityList.SetIsSmallParameters(entityToCheck, Viewports.Count);

                for (int i = 0; i < entityToCheck.Count; i++)
                {
                    Entity entity = entityToCheck[i];

                    // Hidden entities keep their previous flag.
                    if (Layers[entity.LayerName].Visible && entity.Visible)
                        entity.isSmall[viewportIndex] = entity.IsSmall(isSmallParams);
                }
            }
            return areSmall;
		}

		/// <summary>
		/// Saves the active Viewport camera and selected display mode.
		/// </summary>
		/// <param name="saved">Camera.</param>
		public void SaveView(out Camera saved)
		{
			CheckViewports();

			Viewports[ActiveViewport].SaveView(out saved);
		}

		/// <summary>
		/// Restores the active Viewport camera and selected display mode.
		/// </summary>
		/// <param name="saved">Camera.</param>
		public void RestoreView(Camera saved)
		{
            CheckViewports();

			Viewports[ActiveViewport].RestoreView(saved);
		}



		/// <summary>
		/// Re-draws the graphics control.
		/// </summary>
		void OnZoomTimerTick(object sender, EventArgs e)
		{
			// The timer is stopped first so the tick runs once per wheel burst, not repeatedly.
			zoomTimer.Stop();
			mouseWheelScrolling = false;

			// This completes the work that HandleMouseWheel skips when noSmall is true.
			if (noSmall)
			{
				CheckSmall(ActiveViewport);
				AdjustNearAndFarPlanes();
			}

			RenderViewport(ActiveViewport);

			// The view is saved only once per burst, after scrolling stops, so one burst adds one
			// saved view.
			Viewports[ActiveViewport].SavedViews.Save();

			Viewports[ActiveViewport].SetLastZoomPanRotate(false);

			if (mouseWheel)
			{
				mouseWheel = false;
			}


			// This balances the RaiseCameraMoveStarted raised by the first notch of the burst.
			RaiseCameraMoveEnded(ActiveViewport);
		}

		/// <summary>
		/// Actions in response to a mouse wheel movement.
		/// </summary>
		/// <param name="e">Mouse event.</param>
		internal void HandleMouseWheel(MouseEventArgs e)
		{
			if( Viewports.Count == 0 )
				return;

            if (!CheckLastMouseLocation(ActiveViewport, ref e))
                return;

			// The first notch of a burst marks the viewport as being in a zoom, pan or rotate. If
			// the timer is running and mouseWheel is set, further notches are dropped.
			if (!zoomTimer.Enabled)
			{
				Viewports[ActiveViewport].SetLastZoomPanRotate(true);
			}
			else
			{
				if (mouseWheel)
					return;
			}

            // if it is promptly redrawn
            if (Moving || (cursorReleased && !IsSelectByPolygonAction()))
				return;

			Viewport viewport = Viewports[ActiveViewport];

			int scrolled;
			mouseWheelScrolling = true;

			// Only the sign of the wheel delta is used, so every notch zooms by a fixed step of
			// 32. A delta of 120 gives 32, -240 gives -32, and 0 gives 0.
			scrolled = Math.Sign(e.Delta) * 32;

			if (Zoom.ReverseMouseWheel)
				scrolled = -scrolled;

			if (Zoom.Enabled)
			{
				switch (Zoom.ZoomStyle)
				{
				case zoomStyleType.AtCameraTargetPosition:

					ZoomCamera(scrolled, false);
					break;

				case zoomStyleType.AtCursorLocation:

					ZoomCamera(e.Location, scrolled, false);
					break;
                }
			}


			// The matrices are recomputed right after the zoom. The small-entity check and the
			// near and far planes below read the new camera.
			viewport.ComputeMatrices(GetMatrixParameters(), renderContext, true);

			// With noSmall false, small entities and planes are updated on every notch. With
			// noSmall true, this work is deferred to OnZoomTimerTick.
			if (!noSmall)
			{
				CheckSmall(ActiveViewport);
				AdjustNearAndFarPlanes();
			}
			
			// when the zoom event comes after pan or rotate CursorUp is called
			// these two lines serve to make the state consistent with the zoom moving state
			nextAction = actionType.None;
			UpdateRotationCenterVisibility();

			// recalculates the bounding box according to new camera configuration
			viewport.Camera.InvalidateZRange(true);

			// if callback is already enabled it doesn't launch another COMPLETE rendering
			if (!zoomTimer.Enabled)
			{
                // ActivatedView fires only for the first notch of a burst. OnZoomTimerTick raises
                // the matching RaiseCameraMoveEnded when the timer expires.
                RaiseCameraMoveStarted(ActiveViewport);
			}

			// Start on its own does not restart a running timer, so it is stopped first. Each
			// wheel notch then pushes the final redraw in OnZoomTimerTick back by one full
			// interval.
			zoomTimer.Stop(); // this method re-enables Timer even if it is already active !!!
			zoomTimer.Start();
		}

		/// <summary>
		/// Adjust near and far planes.
		/// </summary>
		public void AdjustNearAndFarPlanes()
		{
			Viewports[ActiveViewport].AdjustNeanAndFarPlanes(GetBoundingBoxPoints(Viewports[ActiveViewport]));
		}


		/// <summary>
		/// Returns Bounding Box points.
		/// </summary>
		/// <returns>Bounding box points.</returns>
		internal List<Point3D> GetBoundingBoxPoints(Viewport viewport)
		{
			// The capacity of 13 covers the corner points. The list stays empty when no entity has
			// been added yet, which is signalled by boxMin.X equal to double.MaxValue.
			List<Point3D> pts = new List<Point3D>(13);

			if (entities.boxMin.X != double.MaxValue)
			{
				// Clones are used so the clamping below never alters the stored entity bounds.
				Point3D min = (Point3D)entities.boxMin.Clone();
				Point3D max = (Point3D)entities.boxMax.Clone();

				// With planar reflections, the minimum is lowered to include the mirrored
				// geometry, so it is not clipped by the near and far planes.
				if (viewport.DisplayMode == displayType.Rendered && Rendered.PlanarReflections)
				{
					Plane refPlane = GetPlanarReflectionsPlane();

					var mPt = refPlane.Reflect(max);

					ClampToOrientation(viewport, min, Vector3D.Dot(refPlane.AxisZ, refPlane.Origin + refPlane.DistanceTo(mPt) * refPlane.AxisZ));
				}
				else if (hardwareInfo.isHardwareAccelerated && viewport.DisplayMode != displayType.Wireframe)
				{
					// grid (and entities - only rendered and shaded) may be rendered out of computed bbox
					ClampToOrientation(viewport, min, renderer.CalculateZFromGround(OrientationMode, null, min, max, GroundPlaneDistance));
				}

				pts.AddRange(Utility.GetBoundingBoxCorners(min, max));
			}

			return pts;
		}

		/// <summary>
		/// Lowers the bounding box minimum along the up axis to the given value.
		/// </summary>
		private void ClampToOrientation(Viewport viewport, Point3D min, double z)
		{
			switch (orientationMode)
			{
				case orientationType.Y_Up:
				{
					if (z < min.Y)
						min.Y = z;
				}
					break;
				case orientationType.Z_Up:
				{
					if (z < min.Z)
						min.Z = z;
				}
					break;
			}
		}


        /// <summary>
        /// Updates the entities bounding box if needed.
        /// </summary>
        internal void RefreshBoundingBox()
        {
            // The wait cursor is shown only while an update is actually needed and waitCursor is
            // Busy or Waiting.
            if (entities.boxNeedsUpdate)
            {
                var cursorContainer = GetCursorContainer();

                if (waitCursor == waitCursorType.Busy || waitCursor == waitCursorType.Waiting)
                    SetCursor(cursorType.Wait);

                entities.UpdateBoundingBox();

                if (waitCursor == waitCursorType.Busy || waitCursor == waitCursorType.Waiting)
                    ResetCursor(cursorContainer);
            }
        }


		/// <summary>
		/// Collection of viewport/s in which 3D entities are displayed.
		/// </summary>
		[NotifyParentProperty(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Category("ViewportLayout - Viewports")]
		[Editor("devDept.Eyeshot.Design.Converters.ViewportCollectionEditor", "System.Drawing.Design.UITypeEditor")]
		[Description("Viewports.")]
		public ViewportList Viewports
        {
			get { return viewports; }
			set
			{
                if (viewports != null)
                    RemoveLogicalChild(viewports);

                AddLogicalChild(value);

                // True when the new list differs from the old one. In that case the
                // collection-changed handler is attached to the new list.
                bool viewportsChanged = viewports != value;
				// Viewports are initialized only when an existing empty list is replaced by a
				// non-empty one. A null old or new list skips initialization.
				bool initializeViewports = viewports != null && value != null && viewports.Count == 0 && value.Count > 0;

				viewports = value;

				if (initializeViewports)
					InitializeViewports();

                // Init runs on every assignment, including when the same list is assigned again.
                viewports.Init(this);

				if (viewportsChanged)
					viewports.CollectionChanged += OnViewportsCollectionChanged;
			}
		}

        void OnViewportsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    foreach (var item in e.NewItems)
                    {
                        AddLogicalChild(item);
                    }
                    break;
                case NotifyCollectionChangedAction.Remove:
                    foreach (var item in e.OldItems)
                    {
                        RemoveLogicalChild(item);
                    }
                    break;
            }

            // While initviewpopt is set, only the logical children are updated. Design-time
            // loading and near/far recomputation are skipped.
            if (initviewpopt)
                return;

            // The design surface can add viewports before the control has loaded. In that case the
            // render context is created here.
            if (IsDesignMode() && renderContext == null)
                OnLoaded(this, null); // when VPL added via codedom

            if (e.Action == NotifyCollectionChangedAction.Add || e.Action == NotifyCollectionChangedAction.Remove)
                NearAndFarHaveToBeComputed();
        }

        /// <summary>
        /// Used to serialize Viewports property.
        /// </summary>
        /// <returns>True if Viewports must be serialized.</returns>
        private bool ShouldSerializeViewports()
        {
            return true;
        }

        /// <summary>
		/// Resets Viewports property to default value.
		/// </summary>
		private void ResetViewports()
        {
            viewports.Clear();

            InitializeViewports();

            UpdateViewportLayout();
        }


        /// <summary>
		/// Index of the viewport currently being used.
		/// </summary>
		/// <remarks>Values should range from 0 to Viewports.Count - 1.</remarks>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int ActiveViewport
        {
			get { return activeViewport; }
			set {

                // The range check is skipped while viewports is null or initviewpopt is set. This
                // lets an index be set before the collection is filled.
                if (viewports != null && !initviewpopt)
                {
                    if (value >= Viewports.Count || value < 0)
                        throw new EyeshotException("ActiveViewport property has to range from 0 to Viewports collection Count - 1.");
                }

				activeViewport = value;
			}
		}

        /// <summary>
        /// Gets ActiveViewport.
        /// </summary>
        /// <returns>ActiveViewport.</returns>
        private Viewport GetActiveViewportOrNull()
        {
            // Only the upper bound is checked. A negative index still reaches the indexer.
            if (ActiveViewport < Viewports.Count)
                return Viewports[ActiveViewport];

            return null;
        }


        /// <summary>
        /// Sets the function that initializes general or viewport settings in the Design mode.
        /// </summary>
        public void SetViewportsForDesignTime(DesignTimeFuncHandler func)
        {
            // Only the first handler is kept. Later calls are ignored while a handler is set.
            if (designTimeFunc == null)
                designTimeFunc += func;
        }

        /// <summary>
        /// Sets the function that removes settings in the Design mode.
        /// </summary>
        public void RestoreViewportsForDesignTime(DesignTimeFuncHandler func)
        {
            // Only the first handler is kept, as in SetViewportsForDesignTime.
            if (designTimeRestoreFunc == null)
                designTimeRestoreFunc += func;
        }

        /// <summary>
        /// Used to suspend redraws when changing multiple properties of ViewportLayout or Viewport.
        /// </summary>
        /// <param name="suspend">True to suspend updates.</param>
        public void SuspendUpdate(bool suspend)
        {
            Logger.Instance.Warn(InstanceId, $"Set doNotUpdateViewportLayout: {doNotUpdateViewportLayout}, suspend: {suspend}");

            doNotUpdateViewportLayout = suspend;
        }

        /// <summary>
        /// Refreshes the Viewports collection.
        /// </summary>
        public void UpdateViewportLayout()
        {
            // While updates are suspended through SuspendUpdate, refreshes are dropped, not
            // queued.
            if (doNotUpdateViewportLayout)
                return;

            // Outside design mode, or before a render context exists, this method does nothing.
            if (renderContext != null && IsDesignMode())
            {
                if (designTimeFunc != null)
                    designTimeFunc();

                // The bounds check avoids an exception when the index is out of range or the
                // collection is empty.
                if (ActiveViewport >= 0 && ActiveViewport < Viewports.Count)
                    AdjustNearAndFarPlanes();
                
                if (designTimeRestoreFunc != null)
                    designTimeRestoreFunc();

                Invalidate();
            }
        }


        /// <summary>
        /// Recreates the render data of the entities.
        /// </summary>
        internal void RebuildRenderData()
        {
            if (renderContext != null && AnyViewportHasShadow())
                renderer.CreateContent(RendererVersion, Entities.GetEntityList(), entities.boxMin, entities.boxMax, this);
        }

        /// <summary>
        /// Recreates the render data of the entities, reporting any error.
        /// </summary>
        internal void RenderWithErrorHandling()
        {
            if (Viewports.Count == 0 || renderContext == null)
                return;

            IList<Entity> entityList = Entities.GetEntityList();

            // Render content is built only when there are entities, some viewport has shadows, and
            // both the entities and the context are ready. Errors are reported to the window and
            // to ErrorOccurred instead of being thrown.
            if (entityList.Count > 0 && AnyViewportHasShadow() && IsEntitiesReady() && IsContextReady())
            {
                try
                {
                    renderer.CreateContent(RendererVersion, entityList, entities.boxMin, entities.boxMax, this);

                    SuppressFirstWait();
                    
                }
                catch (Exception ex)
                {
                    showErrorWindow(ex.ToString());

                    if (ErrorOccurred != null)
                        ErrorOccurred(this, new ErrorOccurredEventArgs(ex.ToString(), ex.StackTrace, renderContext.GraphicsDataWithError));
                }
            }
        }

        /// <summary>
        /// Defines the displaying mode of the active viewport.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public displayType DisplayMode
		{
			get { CheckViewports(); return Viewports[ActiveViewport].DisplayMode; }
			set { CheckViewports(); Viewports[ActiveViewport].DisplayMode = value; }
		}
		
		/// <summary>
		/// Defines the initial view for the active viewport (Axonometric, Right, Left, Top, Bottom, Front or Back).
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public viewType InitialView
		{
			get { CheckViewports(); return Viewports[ActiveViewport].InitialView; }
			set { CheckViewports(); Viewports[ActiveViewport].InitialView = value; }
		}

        /// <summary>
        /// Throws an exception if the viewport collection is empty
        /// </summary>
        protected void CheckViewports()
        {
            if (Viewports.Count == 0)
                throw new EyeshotException("A Viewport has to be added to Viewports collection before using this property.");
        }

        /// <summary>
        /// Gets Grid in the active viewport.
        /// </summary>
        /// <returns>Grid.</returns>
        public Grid GetGrid()
        {
            return Viewports[ActiveViewport].Grid;
        }

        /// <summary>
        /// Gets Grids in the active viewport.
        /// </summary>
        /// <returns>Grids.</returns>
        public ObservableCollection<Grid> GetGrids()
        {
            CheckViewports();
            return Viewports[ActiveViewport].Grids;
        }

		/// <summary>
		/// Camera attributes for the active viewport.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Camera Camera
		{
			get { CheckViewports(); return Viewports[ActiveViewport].Camera; }
			set
			{
				CheckViewports();

				Viewports[ActiveViewport].Camera = value;

				if (entities != null)
					AdjustNearAndFarPlanes();

				UpdateViewportLayout();
			}
		}

		/// <summary>
		/// Visuals attributes for the background of the active viewport.
		/// It's a gradient background (or a solid color background) with optional
		/// top and bottom images.
		/// </summary>
        public BackgroundSettings GetBackground()
		{
			CheckViewports();
            return Viewports[ActiveViewport].Background;
		}

        public OriginSymbol GetOriginSymbol()
        {
            CheckViewports();
            return Viewports[ActiveViewport].OriginSymbol;
        }

        /// <summary>
		/// Flag to show vertices or not.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ShowVertices
		{
			get { CheckViewports(); return Viewports[ActiveViewport].ShowVertices; }
			set { CheckViewports(); Viewports[ActiveViewport].ShowVertices = value; }
		}

        /// <summary>
        /// Flag to Show the index number related to the vertex.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShowVertexIndices
        {
            get { CheckViewports(); return Viewports[ActiveViewport].ShowVertexIndices; }
            set { CheckViewports(); Viewports[ActiveViewport].ShowVertexIndices = value; }
        }

		/// <summary>
		/// Size for Vertices in pixels.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int VertexSize
		{
			get { CheckViewports(); return Viewports[ActiveViewport].VertexSize;}
			set { CheckViewports(); Viewports[ActiveViewport].VertexSize = value; }
		}

		/// <summary>
		/// Gets or sets the bounding box settings.
		/// </summary>
		[Category("ViewportLayout")]
		[Description("Bounding box settings.")]
		public BoundingBox BoundingBox
		{
			get { return ddBox; }
			set
			{
                // The old box is detached and disposed before it is replaced. A null value makes
                // the next line throw after the logical child has already been swapped.
                if (ddBox != null)
                    RemoveLogicalChild(ddBox);

                AddLogicalChild(value);

                if (ddBox != null)
					ddBox.Dispose();

				ddBox = value;
				ddBox.ParentViewportLayout = this;
				UpdateViewportLayout();
			}
		}

        /// <summary>
        /// Used to serialize BoundingBox property.
        /// </summary>
        /// <returns>True if BoundingBox must be serialized.</returns>
        private bool IsBoundingBoxDefault()
        {
            return ddBox.ShouldSerializeProperties(CreateDefaultBoundingBox());
        }

        /// <summary>
        /// Resets BoundingBox property to default value.
        /// </summary>
        internal void ResetBoundingBox()
        {
            ddBox = CreateDefaultBoundingBox();
            ddBox.ParentViewportLayout = this;
        }

        /// <summary>
        /// Gets the default value only for serialization purpose.
        /// </summary>
        /// <returns>Default value.</returns>
        private static BoundingBox CreateDefaultBoundingBox()
        {
            return new BoundingBox();
        }

		/// <summary>
		/// If true in case of icoming camera rotation automatically hides labels that are geometrically
		/// back respect the visualization plane.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool AutoHideLabels
		{
			get { CheckViewports(); return Viewports[ActiveViewport].AutoHideLabels; }
			set { CheckViewports(); Viewports[ActiveViewport].AutoHideLabels = value; }
		}

		/// <summary>
		/// Gets a collection containing all labels of the active viewport.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public LabelList Labels
		{
			get { CheckViewports(); return Viewports[ActiveViewport].Labels; }
			set
            {
                CheckViewports();
                Viewports[ActiveViewport].Labels = value;
            }
		}


        /// <summary>
        /// Gets Legends in the active viewport.
        /// </summary>
        /// <returns>Legends.</returns>
        public ObservableCollection<Legend> GetLegends()
        {
            CheckViewports();
            return Viewports[ActiveViewport].Legends;
        }

		/// <summary>
		/// Flag to show labels or not.
		/// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ShowLabels
		{
			get { CheckViewports(); return Viewports[ActiveViewport].ShowLabels; }
			set { CheckViewports(); Viewports[ActiveViewport].ShowLabels = value; }
		}

		/// <summary>
		/// Gets the toolbar (the collection of buttons) for the active viewport.
		/// </summary>
		public ToolBar GetToolBar()
		{
			return Viewports[ActiveViewport].GetToolBar();
		}

        /// <summary>
        /// Gets the toolbars for the active viewport.
        /// </summary>
        public ObservableCollection<ToolBar> GetToolBars()
        {
            return Viewports[ActiveViewport].ToolBars;
        }

		/// <summary>
		/// Gets or sets a value indicating the style of buttons used in the VPL control.
		/// </summary>
		public ButtonSettings ButtonStyle
		{
			get { return buttonStyle; }
			set 
			{ 
				buttonStyle = value;

                // Button visuals are refreshed only after a render context exists.
                if (renderContext != null)
                    Application_WindowFocusChange(null);

				UpdateViewportLayout();
			}
		}

        /// <summary>
        /// Used to serialize ButtonStyle property.
        /// </summary>
        /// <returns>True if ButtonStyle must be serialized.</returns>
        internal bool ShouldSerializeButtonStyle()
        {
            return buttonStyle.ShouldSerializeProperties();
        }

        /// <summary>
        /// Resets ButtonStyle property to default value.
        /// </summary>
        internal void ResetButtonStyle()
        {
            buttonStyle = new ButtonSettings();

            if (renderContext != null)
                Application_WindowFocusChange(null);

            UpdateViewportLayout();
        }

		/// <summary>
		/// First light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 1 attributes.")]
		public LightSettings Light1 
		{ 
			get { return lightSettings[0]; }
			set
			{
				lightSettings[0] = value;

				ApplyLightSettings();
			}
		}

		private void ApplyLightSettings()
		{
			// Light attributes are pushed to the context only once it exists. The stored settings
			// are applied later either way.
			if (renderContext != null)
				renderContext.ProcessLightAttributes(false, false);
			
			UpdateViewportLayout();
		}

        /// <summary>
        /// Used to serialize Light1 property.
        /// </summary>
        /// <returns>True if Light1 must be serialized.</returns>
        private bool ShouldSerializeLight1()
        {
            return lightSettings[0].ShouldSerialize(CreateDefaultLight1());
        }

        /// <summary>
        /// Resets Light1 property to default value.
        /// </summary>
        internal void ResetLight1()
        {
            lightSettings[0] = CreateDefaultLight1();
            UpdateViewportLayout();
        }

        /// <summary>
        /// Default light 1 (higher in the right).
        /// </summary>
        /// <returns>Default light 1 settings.</returns>
        private static LightSettings CreateDefaultLight1()
        {
            // Changing any of these values also changes whether a stored Light1 counts as default
            // for serialization.
            return new LightSettings(new Vector3D(1, 0.8, -0.5), Color.FromArgb(214, 214, 214), Color.FromArgb(146, 146, 146), true, true, true);
        }

        /// <summary>
        /// Default light 2 (left down).
        /// </summary>
        /// <returns>Default light 2 settings.</returns>
        private static LightSettings CreateDefaultLight2()
        {
            return new LightSettings(new Vector3D(-1, -0.5, 0), Color.Black, Color.FromArgb(115, 115, 115), true, true, false);
        }
        /// <summary>
        /// Default light 3 (left higher).
        /// </summary>
        /// <returns>Default light 3 settings.</returns>
        private static LightSettings CreateDefaultLight3()
        {
            return new LightSettings(new Vector3D(-1, -0.8, 0.5), Color.FromArgb(100, 100, 100), Color.Black, true, true, false);
        }
        /// <summary>
        /// Default light 4 (up).
        /// </summary>
        /// <returns>Default light 4 settings.</returns>
        private static LightSettings CreateDefaultLight4()
        {
            // Lights 4 to 8 share identical defaults, and only their enabled flags differ from
            // lights 1 to 3.
            return new LightSettings(Vector3D.AxisY, Color.White, Color.White, true, false, false);
        }
        /// <summary>
        /// Default light 5 (none).
        /// </summary>
        /// <returns>Default light 5 settings.</returns>
        private static LightSettings CreateDefaultLight5()
        {
            return new LightSettings(Vector3D.AxisY, Color.White, Color.White, true, false, false);
        }
        /// <summary>
        /// Default light 6 (none).
        /// </summary>
        /// <returns>Default light 6 settings.</returns>
        private static LightSettings CreateDefaultLight6()
        {
            return new LightSettings(Vector3D.AxisY, Color.White, Color.White, true, false, false);
        }
        /// <summary>
        /// Default light 7 (none).
        /// </summary>
        /// <returns>Default light 7 settings.</returns>
        private static LightSettings CreateDefaultLight7()
        {
            return new LightSettings(Vector3D.AxisY, Color.White, Color.White, true, false, false);
        }
        /// <summary>
        /// Default light 8 (none).
        /// </summary>
        /// <returns>Default light 8 settings.</returns>
        private static LightSettings CreateDefaultLight8()
        {
            return new LightSettings(Vector3D.AxisY, Color.White, Color.White, true, false, false);
        }

        /// <summary>
        /// Second light of the scene.
        /// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 2 attributes.")]
		public LightSettings Light2 
		{ 
			get { return lightSettings[1]; }
			set
			{
				lightSettings[1] = value;

				ApplyLightSettings();
			}
		}


        /// <summary>
        /// Used to serialize Light2 property.
        /// </summary>
        /// <returns>True if Light2 must be serialized.</returns>
        private bool ShouldSerializeLight2()
        {
            return lightSettings[1].ShouldSerialize(CreateDefaultLight2());
        }

        /// <summary>
        /// Resets Light2 property to default value.
        /// </summary>
        internal void ResetLight2()
        {
            lightSettings[1] = CreateDefaultLight2();
            UpdateViewportLayout();
        }

		/// <summary>
		/// Third light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 3 attributes.")]
		public LightSettings Light3 
		{ 
			get { return lightSettings[2]; }
			set
			{
				lightSettings[2] = value; 

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light3 property.
        /// </summary>
        /// <returns>True if Light3 must be serialized.</returns>
        private bool ShouldSerializeLight3()
        {
            return lightSettings[2].ShouldSerialize(CreateDefaultLight3());
        }

        /// <summary>
        /// Resets Light3 property to default value.
        /// </summary>
        internal void ResetLight3()
        {
            lightSettings[2] = CreateDefaultLight3();
            UpdateViewportLayout();
        }

		/// <summary>
		/// Fourth light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 4 attributes.")]
		public LightSettings Light4
		{ 
			get { return lightSettings[3]; }
			set
			{
				lightSettings[3] = value;

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light4 property.
        /// </summary>
        /// <returns>True if Light4 must be serialized.</returns>
        private bool ShouldSerializeLight4()
        {
            return lightSettings[3].ShouldSerialize(CreateDefaultLight4());
        }

        /// <summary>
        /// Resets Light4 property to default value.
        /// </summary>
        internal void ResetLight4()
        {
            lightSettings[3] = CreateDefaultLight4();
            UpdateViewportLayout();
        }

		/// <summary>
		/// Fifth light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 5 attributes.")]
		public LightSettings Light5 
		{ 
			get { return lightSettings[4]; }
			set
			{
				lightSettings[4] = value;

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light5 property.
        /// </summary>
        /// <returns>True if Light5 must be serialized.</returns>
        private bool ShouldSerializeLight5()
        {
            return lightSettings[4].ShouldSerialize(CreateDefaultLight5());
        }

        /// <summary>
        /// Resets Light5 property to default value.
        /// </summary>
        internal void ResetLight5()
        {
            lightSettings[4] = CreateDefaultLight5();
            UpdateViewportLayout();
        }


		/// <summary>
		/// Sixth light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 6 attributes.")]
		public LightSettings Light6 
		{ 
			get { return lightSettings[5]; }
			set
			{
				lightSettings[5] = value;

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light6 property.
        /// </summary>
        /// <returns>True if Light6 must be serialized.</returns>
        private bool ShouldSerializeLight6()
        {
            return lightSettings[5].ShouldSerialize(CreateDefaultLight6());
        }

        /// <summary>
        /// Resets Light6 property to default value.
        /// </summary>
        internal void ResetLight6()
        {
            lightSettings[5] = CreateDefaultLight6();
            UpdateViewportLayout();
        }


		/// <summary>
		/// Seventh light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 7 attributes.")]
		public LightSettings Light7 
		{ 
			get { return lightSettings[6]; }
			set
			{
				lightSettings[6] = value;

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light7 property.
        /// </summary>
        /// <returns>True if Light7 must be serialized.</returns>
        private bool ShouldSerializeLight7()
        {
            return lightSettings[6].ShouldSerialize(CreateDefaultLight7());
        }

        /// <summary>
        /// Resets Light7 property to default value.
        /// </summary>
        internal void ResetLight7()
        {
            lightSettings[6] = CreateDefaultLight7();
            UpdateViewportLayout();
        }

		/// <summary>
		/// Eighth light of the scene.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Light 8 attributes.")]
		public LightSettings Light8 
		{ 
			get { return lightSettings[7]; }
			set
			{
				lightSettings[7] = value;

				ApplyLightSettings();
			}
		}

        /// <summary>
        /// Used to serialize Light8 property.
        /// </summary>
        /// <returns>True if Light8 must be serialized.</returns>
        private bool ShouldSerializeLight8()
        {
            return lightSettings[7].ShouldSerialize(CreateDefaultLight8());
        }

        /// <summary>
        /// Resets Light8 property to default value.
        /// </summary>
        internal void ResetLight8()
        {
            lightSettings[7] = CreateDefaultLight8();
            UpdateViewportLayout();
        }

		/// <summary>
		/// Ambient light intensity.
		/// </summary>
		[Category("ViewportLayout - Lighting")]
		[Description("Ambient light intensity.")]
		public Color AmbientLight 
		{ 
			get { return ambientLight; }
			set
			{
				ambientLight = value;
			
				UpdateViewportLayout();
			}
		}

        /// <summary>
        /// Used to serialize AmbientLight property.
        /// </summary>
        /// <returns>True if AmbientLight must be serialized.</returns>
        private bool ShouldSerializeAmbientLight()
        {
            // This must stay equal to the value set in ResetAmbientLight, or a reset property
            // would be serialized as non-default.
            return ambientLight != Color.FromArgb(50, 50, 50);
        }

        /// <summary>
        /// Resets AmbientLight property to default value.
        /// </summary>
        internal void ResetAmbientLight()
        {
            ambientLight = Color.FromArgb(50, 50, 50);
            UpdateViewportLayout();
        }
	}
}
