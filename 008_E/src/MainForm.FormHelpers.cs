/*
 * Wraps single Windows Forms property sets, event subscriptions and layout calls in static methods
 * that take their target as a plain object and cast it to the needed form, control, timer or
 * image-list type first. A target of the wrong type fails with InvalidCastException at the cast.
 * The layout helpers finish suspend and initialize sequences begun by the caller, and RunStartup2
 * passes control to the bootstrapper's runtime initializer.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Bootstrapper;

namespace E筋模板
{
    public partial class MainForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Pixels of this color in images drawn from the list are treated as transparent.
        /// </summary>
        internal static void SetImageListTransparentColor(object imageList, System.Drawing.Color color) =>
            ((System.Windows.Forms.ImageList)imageList).TransparentColor = color;

        internal static object GetImageListImages(object imageList) =>
            ((System.Windows.Forms.ImageList)imageList).Images;

        /// <summary>
        /// The index must already exist in the collection; a null keyName casts through as a null
        /// string.
        /// </summary>
        internal static void SetImageKeyName(
            object imageCollection,
            int index,
            object keyName
        ) => ((System.Windows.Forms.ImageList.ImageCollection)imageCollection).SetKeyName(index, (string)keyName);

        internal static void SetTimerEnabled(object timer, bool enabled) =>
            ((System.Windows.Forms.Timer)timer).Enabled = enabled;

        /// <summary>
        /// The interval is in milliseconds, and Windows Forms rejects values below one, such as 0.
        /// </summary>
        internal static void SetTimerInterval(
            object timer,
            int interval
        ) => ((System.Windows.Forms.Timer)timer).Interval = interval;

        internal static void AddTimerTick(
            object timer,
            object tickHandler
        ) => ((System.Windows.Forms.Timer)timer).Tick += (EventHandler)tickHandler;

        /// <summary>
        /// Auto-scaling divides the current dimensions by these, so 6x13 designed against 12x26
        /// current doubles control sizes.
        /// </summary>
        internal static void SetAutoScaleDimensions(
            object containerControl,
            SizeF sizeF
        ) => ((System.Windows.Forms.ContainerControl)containerControl).AutoScaleDimensions = sizeF;

        internal static void SetAutoScaleMode(
            object containerControl,
            AutoScaleMode mode
        ) => ((System.Windows.Forms.ContainerControl)containerControl).AutoScaleMode = mode;

        internal static void SetClientSize(
            object form,
            Size size
        ) => ((System.Windows.Forms.Form)form).ClientSize = size;

        internal static object GetControls2(object control) => ((Control)control).Controls;

        internal static void SetFormBorderStyle(
            object form,
            FormBorderStyle formBorderStyle
        ) => ((Form)form).FormBorderStyle = formBorderStyle;

        internal static void SetFormIcon(object form, object icon) =>
            ((Form)form).Icon = (Icon)icon;

        internal static void SetFormMargin(
            object form,
            Padding padding
        ) => ((Form)form).Margin = padding;

        internal static void SetControlName(object control, object name) =>
            ((Control)control).Name = (string)name;

        internal static void SetWindowState(
            object form,
            FormWindowState state
        ) => ((Form)form).WindowState = state;

        internal static void AddFormClosing(
            object form,
            object closingHandler
        ) => ((Form)form).FormClosing += (FormClosingEventHandler)closingHandler;

        internal static void AddFormLoad(
            object form,
            object loadHandler
        ) => ((Form)form).Load += (EventHandler)loadHandler;

        /// <summary>
        /// Ends a SuspendLayout; true runs any layout deferred while suspended, false leaves it for
        /// the next layout pass.
        /// </summary>
        internal static void ResumeControlLayout(object control, bool performLayout) =>
            ((Control)control).ResumeLayout(performLayout);

        internal static void ApplyPerformLayout(object control) =>
            ((Control)control).PerformLayout();

        /// <summary>
        /// Closes a BeginInit, so the component applies the properties set since then as a group.
        /// </summary>
        internal static void FinishInitialization(object component) =>
            ((ISupportInitialize)component).EndInit();

        /// <summary>
        /// Makes the same call as ResumeControlLayout.
        /// </summary>
        internal static void ResumeFormLayout(object control, bool performLayout) =>
            ((Control)control).ResumeLayout(performLayout);

        internal static void ApplyFormLayout(object control) =>
            ((Control)control).PerformLayout();

        /// <summary>
        /// What gets set up here is decided entirely by RuntimeInitializer.
        /// </summary>
        internal static void RunStartup2()
        {
            RuntimeInitializer.Initialize();
        }
    }
}
