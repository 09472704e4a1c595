/*
 * Static helpers that each apply one Windows Forms property, event subscription or layout call to
 * a target passed as object, plus getters for fixed system and named colors. Each helper that
 * takes a target casts it to the type that owns the member, so a target of another type throws
 * InvalidCastException and a null target throws NullReferenceException. Value arguments pass
 * straight through to the property, so any range checks are the property's own. No state is kept
 * between calls. Each call acts only on the objects it is given, and nothing here enforces an
 * order between configuring, adding and laying out controls.
 */
namespace DataTables
{
	partial class TableSetupForm : global::System.Windows.Forms.Form
	{
		/// <summary>
		/// NoInlining keeps each wrapper as its own call frame, so a failing cast or property set
		/// shows this helper's name in the stack trace.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetAutoSize(object e, bool f)
		{
			((global::System.Windows.Forms.Control)e).AutoSize = f;
		}

		/// <summary>
		/// Location is in the parent's client coordinates, so the same point places the control
		/// differently under different parents.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetLocation(object e, System.Drawing.Point f)
		{
			((global::System.Windows.Forms.Control)e).Location = f;
		}

		/// <summary>
		/// Margin is the outside spacing that layout containers honour around the control.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetMargin(object e, global::System.Windows.Forms.Padding f)
		{
			((global::System.Windows.Forms.Control)e).Margin = f;
		}

		/// <summary>
		/// The cast to String throws if f is a non-string object, while a null f gets through the
		/// cast.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetName(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Name = (global::System.String)f;
		}

		/// <summary>
		/// Setting Size also moves the right and bottom edges, which matters for anchored children
		/// laid out later.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetSize(object e, System.Drawing.Size f)
		{
			((global::System.Windows.Forms.Control)e).Size = f;
		}

		/// <summary>
		/// TabIndex only orders focus among controls that share a parent.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetTabIndex(object e, int f)
		{
			((global::System.Windows.Forms.Control)e).TabIndex = f;
		}

		/// <summary>
		/// The cast fails unless f is a MouseEventHandler, so a plain EventHandler cannot be
		/// attached here. Adding a null handler leaves the event unchanged.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddMouseDownHandler(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).MouseDown += (global::System.Windows.Forms.MouseEventHandler)f;
		}

		/// <summary>
		/// The font is cast from object, so any non-Font argument throws before the control is
		/// touched.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetFont(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Font = (global::System.Drawing.Font)f;
		}

		/// <summary>
		/// ListControl covers both ComboBox and ListBox, so either can be passed.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetFormattingEnabled(object e, bool f)
		{
			((global::System.Windows.Forms.ListControl)e).FormattingEnabled = f;
		}

		/// <summary>
		/// The first argument must be a combo box's Items collection, not the combo box itself. A
		/// string[] also passes the object[] cast through array covariance, and a null element
		/// makes AddRange throw.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddComboBoxItems(object e, object f)
		{
			((global::System.Windows.Forms.ComboBox.ObjectCollection)e).AddRange((object[])f);
		}

		/// <summary>
		/// Leave fires when focus moves off the control.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddLeaveHandler(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Leave += (global::System.EventHandler)f;
		}

		/// <summary>
		/// Needs a ButtonBase, so buttons, check boxes and radio buttons are accepted but other
		/// controls throw.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetUseVisualStyleBackColor(object e, bool f)
		{
			((global::System.Windows.Forms.ButtonBase)e).UseVisualStyleBackColor = f;
		}

		/// <summary>
		/// Narrower than the Control-based wrappers: only a CheckBox target passes the cast.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddCheckedChangedHandler(object e, object f)
		{
			((global::System.Windows.Forms.CheckBox)e).CheckedChanged += (global::System.EventHandler)f;
		}

		/// <summary>
		/// Only a TextBox is accepted; other text-bearing controls fail the cast.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetTextAlign(object e, System.Windows.Forms.HorizontalAlignment f)
		{
			((global::System.Windows.Forms.TextBox)e).TextAlign = f;
		}

		/// <summary>
		/// The cast requires a ComboBox, even though SelectedIndexChanged also exists on list
		/// boxes.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddSelectedIndexChangedHandler(object e, object f)
		{
			((global::System.Windows.Forms.ComboBox)e).SelectedIndexChanged += (global::System.EventHandler)f;
		}

		/// <summary>
		/// Anchor ties the control's edges to its parent's edges, so later parent resizes stretch
		/// or move it.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetAnchor(object e, System.Windows.Forms.AnchorStyles f)
		{
			((global::System.Windows.Forms.Control)e).Anchor = f;
		}

		/// <summary>
		/// Returns the live collection, so controls added to it become children at once.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static object GetControls(object e)
		{
			// Typed as object so it can be handed straight to AddControl as its first argument.
			return ((global::System.Windows.Forms.Control)e).Controls;
		}

		/// <summary>
		/// Adding a control to a collection makes that collection's owner its parent, taking the
		/// control out of any earlier parent's collection.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddControl(object e, object f)
		{
			((global::System.Windows.Forms.Control.ControlCollection)e).Add((global::System.Windows.Forms.Control)f);
		}

		/// <summary>
		/// SelectedIndex counts tab pages in the order they were added to the tab control.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetSelectedTabIndex(object e, int f)
		{
			((global::System.Windows.Forms.TabControl)e).SelectedIndex = f;
		}

		/// <summary>
		/// A theme-dependent system color, so the shade follows the user's display settings.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetControlColor()
		{
			// Control is the system face color of dialogs and buttons.
			return global::System.Drawing.SystemColors.Control;
		}

		/// <summary>
		/// BackColor set on a container is inherited by children that keep the default.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetBackColor(object e, global::System.Drawing.Color f)
		{
			((global::System.Windows.Forms.Control)e).BackColor = f;
		}

		/// <summary>
		/// Casts to TabPage, so a plain control passed here fails even though Location exists on
		/// it.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetTabPageLocation(object e, global::System.Drawing.Point f)
		{
			((global::System.Windows.Forms.TabPage)e).Location = f;
		}

		/// <summary>
		/// Padding is the inner spacing between the control's edge and its content.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetPadding(object e, System.Windows.Forms.Padding f)
		{
			((global::System.Windows.Forms.Control)e).Padding = f;
		}

		/// <summary>
		/// Same property as SetTabIndex, but the cast admits only a TabPage.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetTabPageTabIndex(object e, int f)
		{
			((global::System.Windows.Forms.TabPage)e).TabIndex = f;
		}

		/// <summary>
		/// Only a GroupBox passes the cast.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetGroupBoxTabStop(object e, bool f)
		{
			((global::System.Windows.Forms.GroupBox)e).TabStop = f;
		}

		/// <summary>
		/// A named color, fixed regardless of the user's theme.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetBlueColor()
		{
			return global::System.Drawing.Color.Blue;
		}

		/// <summary>
		/// Click needs a plain EventHandler, unlike the mouse-down wrapper.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddClickHandler(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Click += (global::System.EventHandler)f;
		}

		/// <summary>
		/// The handler must be a CancelEventHandler, which lets it veto focus leaving the control
		/// by setting Cancel.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddValidatingHandler(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Validating += (global::System.ComponentModel.CancelEventHandler)f;
		}

		/// <summary>
		/// Alpha is fixed at 255, so the color is opaque. Each of e, f and g must lie in 0 to 255
		/// or FromArgb throws ArgumentException; for example 255, 255, 0 is opaque yellow.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color ColorFromRgb(int e, int f, int g)
		{
			return global::System.Drawing.Color.FromArgb(e, f, g);
		}

		/// <summary>
		/// Changes the style object in place; grids and cells that already hold this style see the
		/// new color.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleBackColor(object e, global::System.Drawing.Color f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).BackColor = f;
		}

		/// <summary>
		/// The style applies to every other row, starting with the second, and overrides the
		/// default style for those rows.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetAlternatingRowsDefaultCellStyle(object e, object f)
		{
			((global::System.Windows.Forms.DataGridView)e).AlternatingRowsDefaultCellStyle = (System.Windows.Forms.DataGridViewCellStyle)f;
		}

		/// <summary>
		/// Window is the system background for text and grid areas.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetWindowColor()
		{
			return global::System.Drawing.SystemColors.Window;
		}

		/// <summary>
		/// BackgroundColor fills the grid area not covered by cells, which is distinct from the
		/// cells' own back color.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetBackgroundColor(object e, System.Drawing.Color f)
		{
			((global::System.Windows.Forms.DataGridView)e).BackgroundColor = f;
		}

		/// <summary>
		/// Alignment places the content of cells using this style.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleAlignment(object e, global::System.Windows.Forms.DataGridViewContentAlignment f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).Alignment = f;
		}

		/// <summary>
		/// A null f passes the cast and clears the style's font, so the grid's inherited font is
		/// used.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleFont(object e, object f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).Font = (System.Drawing.Font)f;
		}

		/// <summary>
		/// WindowText pairs with Window as the theme's normal text color.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetWindowTextColor()
		{
			return global::System.Drawing.SystemColors.WindowText;
		}

		/// <summary>
		/// Sets the text color of cells drawn with this style when they are not selected.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleForeColor(object e, global::System.Drawing.Color f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).ForeColor = f;
		}

		/// <summary>
		/// Highlight is the theme's selection background.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetHighlightColor()
		{
			return global::System.Drawing.SystemColors.Highlight;
		}

		/// <summary>
		/// Used only while a cell is selected; the normal back color applies otherwise.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleSelectionBackColor(object e, global::System.Drawing.Color f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).SelectionBackColor = f;
		}

		/// <summary>
		/// HighlightText is the text color meant to contrast with Highlight.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetHighlightTextColor()
		{
			return global::System.Drawing.SystemColors.HighlightText;
		}

		/// <summary>
		/// Pairs with the selection back color so selected text stays readable.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleSelectionForeColor(object e, global::System.Drawing.Color f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).SelectionForeColor = f;
		}

		/// <summary>
		/// True wraps cell text onto more lines, False keeps it on one line, and NotSet inherits
		/// from the next style up.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetCellStyleWrapMode(object e, System.Windows.Forms.DataGridViewTriState f)
		{
			((global::System.Windows.Forms.DataGridViewCellStyle)e).WrapMode = f;
		}

		/// <summary>
		/// The style is cast from object and assigned whole, replacing the header style rather than
		/// merging with it.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetColumnHeadersDefaultCellStyle(object e, object f)
		{
			((global::System.Windows.Forms.DataGridView)e).ColumnHeadersDefaultCellStyle = (System.Windows.Forms.DataGridViewCellStyle)f;
		}

		/// <summary>
		/// The size mode decides whether the header height follows its content or stays as set.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetColumnHeadersHeightSizeMode(object e, System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode f)
		{
			((global::System.Windows.Forms.DataGridView)e).ColumnHeadersHeightSizeMode = f;
		}

		/// <summary>
		/// ControlText is the theme's normal text color on control faces.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetControlTextColor()
		{
			return global::System.Drawing.SystemColors.ControlText;
		}

		/// <summary>
		/// The default style is the base that alternating, row and column styles build on.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetDefaultCellStyle(object e, object f)
		{
			((global::System.Windows.Forms.DataGridView)e).DefaultCellStyle = (global::System.Windows.Forms.DataGridViewCellStyle)f;
		}

		/// <summary>
		/// ImeMode governs the input method editor state while the control has focus.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetImeMode(object e, System.Windows.Forms.ImeMode f)
		{
			((global::System.Windows.Forms.Control)e).ImeMode = f;
		}

		/// <summary>
		/// Row headers take this style instead of the grid's default cell style.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetRowHeadersDefaultCellStyle(object e, object f)
		{
			((global::System.Windows.Forms.DataGridView)e).RowHeadersDefaultCellStyle = (System.Windows.Forms.DataGridViewCellStyle)f;
		}

		/// <summary>
		/// Width in pixels of the header column at the left of the rows.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetRowHeadersWidth(object e, int f)
		{
			((global::System.Windows.Forms.DataGridView)e).RowHeadersWidth = f;
		}

		/// <summary>
		/// Returns the grid's template row; new rows copy its settings, so rows already present
		/// keep theirs.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static object GetRowTemplate(object e)
		{
			// Returned as object so it can be passed to the style and height setters below.
			return ((global::System.Windows.Forms.DataGridView)e).RowTemplate;
		}

		/// <summary>
		/// DataGridViewBand is the common base of rows and columns, so either kind of band may be
		/// passed.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static object GetBandDefaultCellStyle(object e)
		{
			// Returns the style object itself, so later setter calls change that band's style
			// directly.
			return ((global::System.Windows.Forms.DataGridViewBand)e).DefaultCellStyle;
		}

		/// <summary>
		/// Another fixed named color, independent of the theme.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static global::System.Drawing.Color GetBlackColor()
		{
			return global::System.Drawing.Color.Black;
		}

		/// <summary>
		/// Applied to the row template, the height reaches only rows created afterwards.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetRowHeight(object e, int f)
		{
			((global::System.Windows.Forms.DataGridViewRow)e).Height = f;
		}

		/// <summary>
		/// The scale dimensions give the font or DPI size the layout was measured against, and
		/// scaling compares them with the running system.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetAutoScaleDimensions(object e, System.Drawing.SizeF f)
		{
			((global::System.Windows.Forms.ContainerControl)e).AutoScaleDimensions = f;
		}

		/// <summary>
		/// The scale mode chooses whether those dimensions are font-based or DPI-based.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetAutoScaleMode(object e, System.Windows.Forms.AutoScaleMode f)
		{
			((global::System.Windows.Forms.ContainerControl)e).AutoScaleMode = f;
		}

		/// <summary>
		/// ClientSize excludes the border and title bar, so the outer window ends up larger.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetClientSize(object e, System.Drawing.Size f)
		{
			((global::System.Windows.Forms.Form)e).ClientSize = f;
		}

		/// <summary>
		/// Same result as GetControls; both return the target's live child collection.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static object GetChildControls(object e)
		{
			return ((global::System.Windows.Forms.Control)e).Controls;
		}

		/// <summary>
		/// GetObject returns null when no resource has the given name, and the cast to string
		/// throws on a non-string key.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static object GetResourceObject(object e, object f)
		{
			return ((global::System.Resources.ResourceManager)e).GetObject((string)f);
		}

		/// <summary>
		/// The resource object must be an Icon or the cast throws; a null object passes through the
		/// cast.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetIcon(object e, object f)
		{
			((global::System.Windows.Forms.Form)e).Icon = (global::System.Drawing.Icon)f;
		}

		/// <summary>
		/// Same Margin property as SetMargin, but the cast accepts only a Form.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetFormMargin(object e, System.Windows.Forms.Padding f)
		{
			((global::System.Windows.Forms.Form)e).Margin = f;
		}

		/// <summary>
		/// Controls whether the title bar offers a maximize button.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetMaximizeBox(object e, bool f)
		{
			((global::System.Windows.Forms.Form)e).MaximizeBox = f;
		}

		/// <summary>
		/// Controls whether the title bar offers a minimize button.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetMinimizeBox(object e, bool f)
		{
			((global::System.Windows.Forms.Form)e).MinimizeBox = f;
		}

		/// <summary>
		/// Same as SetName; the Control cast accepts a form as well.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetFormName(object e, object f)
		{
			((global::System.Windows.Forms.Control)e).Name = (global::System.String)f;
		}

		/// <summary>
		/// StartPosition is read when the form is first shown, so a value set afterwards does not
		/// move an open form.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetStartPosition(object e, System.Windows.Forms.FormStartPosition f)
		{
			((global::System.Windows.Forms.Form)e).StartPosition = f;
		}

		/// <summary>
		/// A top-most form stays above windows that are not top-most, even when it loses focus.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetTopMost(object e, bool f)
		{
			((global::System.Windows.Forms.Form)e).TopMost = f;
		}

		/// <summary>
		/// Load fires once, before the form is first shown.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void AddLoadHandler(object e, object f)
		{
			((global::System.Windows.Forms.Form)e).Load += (global::System.EventHandler)f;
		}

		/// <summary>
		/// With f false, pending layout is not applied, which is why a separate PerformLayout call
		/// exists.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void ResumeControlLayout(object e, bool f)
		{
			((global::System.Windows.Forms.Control)e).ResumeLayout(f);
		}

		/// <summary>
		/// Forces the layout pass that ResumeLayout(false) skipped.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void PerformControlLayout(object e)
		{
			((global::System.Windows.Forms.Control)e).PerformLayout();
		}

		/// <summary>
		/// Accepts any object implementing ISupportInitialize and ends the batch initialization
		/// begun by its BeginInit.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void EndInitialize(object e)
		{
			((global::System.ComponentModel.ISupportInitialize)e).EndInit();
		}

		/// <summary>
		/// Same call as ResumeControlLayout, kept under a separate name.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void ResumeFormLayout(object e, bool f)
		{
			((global::System.Windows.Forms.Control)e).ResumeLayout(f);
		}

		/// <summary>
		/// Same call as PerformControlLayout.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void PerformFormLayout(object e)
		{
			((global::System.Windows.Forms.Control)e).PerformLayout();
		}

		/// <summary>
		/// Takes no target and passes no arguments; it forwards to a static method of the User
		/// class.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void ApplyDataGridViewWhiteSelection()
		{
			global::User.DataGridViewWhiteSelection();
		}
	}
}
