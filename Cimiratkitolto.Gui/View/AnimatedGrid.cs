/*
 * Shows a UserControl with an animation that grows it out of the button that opened it, and
 * shrinks it back into a button before removing it. btn_ClickOpen builds the control by
 * reflection, disables the button and adds the control to kulsoGrid. btn_ClickClose runs the
 * reverse animation and re-enables the button. The control is removed in sb_Completed once the
 * vertical move ends. Both methods replace the "MyEffect" resource of this grid with their opacity
 * storyboard.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace Cimiratkitolto.Gui.View
{
    public class AnimatedGrid : Grid
    {
        /// <summary>
        /// Egy gomb lenyomása után duration másodperc alatt animáltan, a gomb helyéről felnagyítva
        /// megjeleníti az ucTipus típusú UC-t a kulsoGrid-ben.
        /// </summary>
        public void btn_ClickOpen(object sender, double duration, ref AnimatedGrid kulsoGrid, Type ucTipus)
        {
            // A null target grid is rejected before any control is built or the button is changed.
            if (kulsoGrid == null)
            {
                throw new Exception("kulsoGrid nincs beállítva!!");
            }
            Button b;
            if (sender is Button)
            {
                b = (Button)sender;
            }
            else if (sender is Telerik.Windows.Controls.RadButton)
            {
                b = (Button)sender;
            }
            else
            {
                throw new Exception("Nem gomb!");
            }

            // The control type must have a public parameterless constructor and a settable
            // "fromButton" property that receives the opening button.
            UserControl B1;
            System.Reflection.ConstructorInfo ci = ucTipus.GetConstructor(new Type[] { });
            if (ci != null)
            {
                B1 = (UserControl)ci.Invoke(new object[] { });
                B1.GetType().GetProperty("fromButton").SetValue(B1, b);
            }
            else
            {
                throw new Exception("Nem talált konstruktort a Tag-hez!");
            }

            // The button stays disabled while the control is open and is enabled again by
            // btn_ClickClose.
            b.IsEnabled = false;

            // The position of the button's top-left corner in kulsoGrid coordinates is where the
            // animation starts.
            Point p = b.TransformToAncestor(kulsoGrid).Transform(new Point(0, 0));
            B1.Opacity = 0;
            // The start scale is the button's size as a fraction of the grid. For example, a
            // 100x40 button at (200,50) in a 1000x800 grid gives scale 0.1 and 0.05 and
            // translation (200,50). If the control fills the grid, it starts exactly over the
            // button.
            var scalewidth = b.ActualWidth / kulsoGrid.ActualWidth;
            var scaleheight = b.ActualHeight / kulsoGrid.ActualHeight;
            TranslateTransform tt = new System.Windows.Media.TranslateTransform(p.X, p.Y);
            ScaleTransform st = new System.Windows.Media.ScaleTransform(scalewidth, scaleheight);

            // Scale is applied before translation, so the offset is in unscaled grid coordinates
            // and is not shrunk by the scale.
            TransformGroup tg = new TransformGroup();
            tg.Children.Add(st);
            tg.Children.Add(tt);

            B1.RenderTransform = tg;



            // The fade-in takes a fifth of the duration, while movement and scaling take the whole
            // duration.
            DoubleAnimation animationOpacity = new DoubleAnimation(0, 1, new Duration(TimeSpan.FromSeconds(duration / 5)));
            DoubleAnimation animationX = new DoubleAnimation(p.X, 0, new Duration(TimeSpan.FromSeconds(duration)));
            DoubleAnimation animationY = new DoubleAnimation(p.Y, 0, new Duration(TimeSpan.FromSeconds(duration)));
            DoubleAnimation animationW = new DoubleAnimation(scalewidth, 1, new Duration(TimeSpan.FromSeconds(duration)));
            DoubleAnimation animationH = new DoubleAnimation(scaleheight, 1, new Duration(TimeSpan.FromSeconds(duration)));

            CircleEase circleEase = new CircleEase();
            circleEase.EasingMode = EasingMode.EaseOut; /* Or any other Easing modes */

            // Only the movement is eased. Scaling runs linearly.
            animationY.EasingFunction = circleEase;
            animationX.EasingFunction = circleEase; /* Assigning the easing function to the animation*/

            Storyboard sbDecrease = new Storyboard();
            Storyboard.SetTarget(animationOpacity, B1);
            Storyboard.SetTargetProperty(animationOpacity, new PropertyPath(UserControl.OpacityProperty));
            sbDecrease.Children.Add(animationOpacity);

            // The resources of this grid are cleared first, so adding the "MyEffect" key does not
            // fail on a duplicate key when the method is called again.
            this.Resources.Clear();
            this.Resources.Add("MyEffect", sbDecrease);

            // The control is added to the grid before the animations start so that it is in the
            // visual tree while they run.
            kulsoGrid.Children.Add(B1);

            sbDecrease.Begin();
            tt.BeginAnimation(TranslateTransform.XProperty, animationX);
            tt.BeginAnimation(TranslateTransform.YProperty, animationY);
            st.BeginAnimation(ScaleTransform.ScaleXProperty, animationW);
            st.BeginAnimation(ScaleTransform.ScaleYProperty, animationH);
        }


        /// <summary>
        /// Animáltan eltünteti a B1 UC-t a toButton helyére zsugorítva,
        /// és a végén eltávolítja a kulsoGrid-ből.
        /// </summary>
        public void btn_ClickClose(object toButton, double duration, AnimatedGrid kulsoGrid, UserControl B1)
        {
            if (kulsoGrid == null)
            {
                throw new Exception("kulsoGrid nincs beállítva!!");
            }
            Button b;
            if (toButton is Button)
            {
                b = (Button)toButton;
            }
            else if (toButton is Telerik.Windows.Controls.RadButton)
            {
                b = (Button)toButton;
            }
            else
            {
                throw new Exception("Nem gomb!");
            }

            // The target position and scale are computed the same way as when opening, but the
            // animations run from identity to these values.
            Point p = b.TransformToAncestor(kulsoGrid).Transform(new Point(0, 0));
            var scalewidth = b.ActualWidth / kulsoGrid.ActualWidth;
            var scaleheight = b.ActualHeight / kulsoGrid.ActualHeight;
            // A new transform group replaces the one set at opening and starts at identity, so the
            // control begins at full size in its final place.
            TranslateTransform tt = new System.Windows.Media.TranslateTransform(0, 0);
            ScaleTransform st = new System.Windows.Media.ScaleTransform(1, 1);
            TransformGroup tg = new TransformGroup();
            tg.Children.Add(st);
            tg.Children.Add(tt);
            B1.RenderTransform = tg;

            DoubleAnimation animationOpacity = new DoubleAnimation(1, 0, new Duration(TimeSpan.FromSeconds(duration / 3)));
            // Horizontal movement and scaling take the first three fifths of the duration. The
            // vertical move waits until four fifths and then runs for the last fifth, so it ends
            // at the full duration.
            DoubleAnimation animationX = new DoubleAnimation(0, p.X, new Duration(TimeSpan.FromSeconds(duration * 3 / 5)));
            DoubleAnimation animationY = new DoubleAnimation(0, p.Y, new Duration(TimeSpan.FromSeconds(duration / 5)));
            animationY.BeginTime = TimeSpan.FromSeconds(duration * 4 / 5);

            CircleEase circleEase = new CircleEase();
            circleEase.EasingMode = EasingMode.EaseOut; /* Or any other Easing modes */

            animationY.EasingFunction = circleEase;
            animationOpacity.EasingFunction = circleEase; /* Assigning the easing function to the animation*/
            // The fade-out starts together with the vertical move.
            animationOpacity.BeginTime = TimeSpan.FromSeconds(duration * 4 / 5);


            DoubleAnimation animationW = new DoubleAnimation(1, scalewidth, new Duration(TimeSpan.FromSeconds(duration * 3 / 5)));
            DoubleAnimation animationH = new DoubleAnimation(1, scaleheight, new Duration(TimeSpan.FromSeconds(duration * 3 / 5)));



            // The control is removed from the grid only after the vertical move, which is the last
            // movement to finish.
            animationY.Completed += (object sender, EventArgs args) => sb_Completed(sender, args, kulsoGrid, B1);


            Storyboard sbDecrease = new Storyboard();
            Storyboard.SetTarget(animationOpacity, B1);
            Storyboard.SetTargetProperty(animationOpacity, new PropertyPath(UserControl.OpacityProperty));
            sbDecrease.Children.Add(animationOpacity);


            this.Resources.Clear();
            this.Resources.Add("MyEffect", sbDecrease);

            sbDecrease.Begin();


            tt.BeginAnimation(TranslateTransform.XProperty, animationX);
            tt.BeginAnimation(TranslateTransform.YProperty, animationY);
            st.BeginAnimation(ScaleTransform.ScaleXProperty, animationW);
            st.BeginAnimation(ScaleTransform.ScaleYProperty, animationH);
            // The button is enabled as soon as the animations are started, not when they finish.
            b.IsEnabled = true;
        }

        /// <summary>
        /// The closing animation calls this method when it completes, to take the closed control
        /// out of the grid.
        /// </summary>
        private void sb_Completed(object sender, EventArgs args, AnimatedGrid kulsoGrid, UserControl B1)
        {
            kulsoGrid.Children.Remove(B1);
        }
    }
}
