/*
 * Adds an animated hover fade and a pressed look to a layered control. Mouse enter and leave set
 * the start and end alpha and the direction, and StartHovering asks the parent to keep redrawing
 * this control. Each DrawControl paints the plain state at full opacity, then overlays HoverState
 * at the next alpha step. When the alpha reaches its end, the control tells the parent to stop and
 * clears HoveringStarted. Mouse down and up only swap the overlay state between Pressed and Hover
 * and ask the parent to repaint.
 */
using System;
using System.Windows.Forms;

namespace BorderSkin
{
    public class LayeredButtonBase : LayeredControlBase
    {
        int HoverAlpha;
        int HoverSpeed;
        int HoverEnd;
        private const int DefaultHoverSpeed = 18;
        private const int HoverIn = 1;
        private const int HoverOut = -1;
        public bool HoveringStarted;
        public ButtonState HoverState;
        /// <summary>
        /// When not None, this state overrides every computed state in State.
        /// </summary>
        public ButtonState ForceState;

        public LayeredButtonBase(SkinBorder Parent) : base(Parent)
        {
            MouseEnter += new MouseEnterEventHandler(HandleMouseEnter);
            MouseLeave += new MouseLeaveEventHandler(HandleMouseLeave);
            MouseDown += new MouseDownEventHandler(HandleMouseDown);
            MouseUp += new MouseUpEventHandler(HandleMouseUp);
            HoverAlpha = 0;
            HoverSpeed = 0;
            HoverEnd = 0;
            HoveringStarted = false;
            HoverState = ButtonState.Hover;
            ForceState = ButtonState.None;
        }

        protected override void DrawControl()
        {
            Draw(State, 255);
            if (Enabled && HoveringStarted)
            {
                // Steps of 18 from 0 run 18, 36 … 252, then 270 is clamped to 255; fading out runs
                // 237 … 3, then -15 is clamped to 0, so both directions take 15 frames.
                HoverAlpha = HoverAlpha + HoverSpeed;
                if (HoverAlpha < 0 || HoverAlpha > 255) HoverAlpha = HoverEnd;
                Draw(HoverState, (byte)HoverAlpha);
                // Reaching the end alpha is the only point where the parent is asked to stop the
                // hover updates.
                if (HoverAlpha == HoverEnd)
                {
                    Parent.EndHoverRequest(this);
                    HoveringStarted = false;
                }
            }
            else
            {
                // A disabled button drops any running fade without drawing the overlay.
                HoveringStarted = false;
            }
        }

        protected virtual void Draw(ButtonState State, byte Opacity)
        {
            if (Parent != null) SkinElement.DrawButton(Parent.BufferImage, Parent.Activated, State, Location, Size.Width, Parent.Maximized, Opacity);
        }

        private void HandleMouseEnter(object sender, MouseEventArgs e)
        {
            OnMouseEnter();
        }

        private void HandleMouseLeave(object sender)
        {
            OnMouseLeave();
        }

        private void HandleMouseDown(object sender, MouseEventArgs e)
        {
            OnMouseDown();
        }

        private void HandleMouseUp(object sender, MouseEventArgs e)
        {
            OnMouseUp();
        }

        private void OnMouseEnter()
        {
            // Entering always restarts the fade from 0, even if a fade-out was half done.
            HoverAlpha = 0;
            HoverEnd = 255;
            StartHovering(HoverIn);
        }

        private void OnMouseLeave()
        {
            HoverAlpha = 255;
            HoverEnd = 0;
            StartHovering(HoverOut);
        }

        private void OnMouseDown()
        {
            HoverState = ButtonState.Pressed;
            Parent.Update();
        }

        private void OnMouseUp()
        {
            HoverState = ButtonState.Hover;
            Parent.Update();
        }

        public void StartHovering(int Type)
        {
            // Type is HoverIn (1) or HoverOut (-1), which gives a change of +18 or -18 alpha per
            // frame.
            HoverSpeed = DefaultHoverSpeed * Type;
            HoveringStarted = true;
            Parent.RequestHoverUpdate(this);
        }

        public virtual ButtonState State
        {
            get
            {
                if (ForceState != ButtonState.None) return ForceState;
                ButtonState ReturnState = ButtonState.Disabled;
                if (Enabled)
                {
                    ReturnState = ButtonState.Normal;
                    // While a fade runs, the base state stays Normal, so the hover look comes only
                    // from the overlay drawn in DrawControl.
                    if (!HoveringStarted)
                    {
                        if (Hovered && !Pressed) ReturnState = ButtonState.Hover;
                        if (Pressed && Hovered) ReturnState = ButtonState.Pressed;
                    }
                }
                return ReturnState;
            }
        }
    }

}
