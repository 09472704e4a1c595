/*
 * Static helpers that each take loosely typed object arguments, cast them to one concrete type
 * (ToCAD.Entity, WinForms controls and progress bars, ArrayList, generic lists, Hashtable, regex
 * objects, strings or arrays) and forward a single property access or method call. The helpers
 * share no state and need no call order. A wrong-typed argument throws InvalidCastException at the
 * cast, before any member is touched.
 */
using Publics;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
namespace Publics
{
public partial class Acad : Methods
{
#region ToCAD methods
/// <summary>
/// Returned as object, so callers must cast the name back themselves.
/// </summary>
internal static object GetObjectName(object e)
{
return (((ToCAD.Entity)e).ObjectName);
}
internal static double GetLinearScaleFactor(object e)
{
return (((ToCAD.Entity)e).LinearScaleFactor);
}
internal static object GetTextOverride(object e)
{
return (((ToCAD.Entity)e).TextOverride);
}
internal static double GetMeasurement(object e)
{
return ((ToCAD.Entity)e).Measurement();
}
internal static object GetTextPosition(object e)
{
return (((ToCAD.Entity)e).TextPosition);
}
/// <summary>
/// Set the maximum before the value, because ProgressBar rejects a Value outside Minimum..Maximum
/// with ArgumentOutOfRangeException.
/// </summary>
internal static void SetProgressMaximum(object e, int i)
{
((ProgressBar)e).Maximum = i;
}

/// <summary>
/// For example, with Maximum 10 a value of 11 throws instead of clamping.
/// </summary>
internal static void SetProgressValue(object e, int value)
{
((ProgressBar)e).Value = value;	
}
internal static void SetControlVisible(object e, bool i)
{
((Control)e).Visible = i;
}
internal static Point GetControlLocation(object e)
{
return ((Control)e).Location;
}
internal static void SetControlLocation(object e, Point i)
{
((Control)e).Location = i;
}
internal static Size GetControlSize(object e)
{
return  ((Control)e).Size;
}
internal static void SetControlSize(object e, Size i)
{
((Control)e).Size = i;
}

/// <summary>
/// The (string) cast lets null through but throws for any non-string object.
/// </summary>
internal static void SetTextString(object e, object i)
{
((ToCAD.Entity)e).TextString = (string)i;
}
internal static void SetStyleName(object e, object i)
{
((ToCAD.Entity)e).StyleName = (string)i;
}
/// <summary>
/// String.Concat turns null arguments into empty text, so ("A", 1, null) gives "A1".
/// </summary>
internal static object ConcatThree2(object e, object i, object l)
{
return string.Concat(e, i, l);
}
internal static void SetControlText2(object e, object i)
{
((Control)e).Text = (string)i;
}
internal static object GetTagString(object e)
{
return ((ToCAD.Entity)e).TagString;
}
internal static object GetStyleName(object e)
{
return ((ToCAD.Entity)e).StyleName;
}
/// <summary>
/// Returns the index of the added item, which is the count before the add: a list of 2 items
/// returns 2.
/// </summary>
internal static int addArrayList(object e, object i)
{
return  ((System.Collections.ArrayList) e).Add(i);
}
/// <summary>
/// Start plus length must stay within the string: ("ABCDEF", 1, 3) gives "BCD", and ("ABCDEF", 4,
/// 3) throws.
/// </summary>
internal static object SubstringRange(object e, int i, int l)
{
return ((string) e).Substring(i, l);
}
/// <summary>
/// ("ABCDEF", 4) gives "EF"; a start equal to the length gives "".
/// </summary>
internal static object SubstringFrom(object e, int i)
{
return ((string) e).Substring(i);
}
internal static int GetListCount(object e)
{
return ((System.Collections.ArrayList) e).Count;
}
internal static object GetarraylistElement(object e, int i)
{
return ((System.Collections.ArrayList) e)[i];
}
/// <summary>
/// Later items shift down one index, so a forward loop that removes an item must not advance its
/// index afterwards.
/// </summary>
internal static void RemoveListItemAt(object e, int i)
{
((System.Collections.ArrayList) e).RemoveAt(i);
}
internal static object GetExceptionMessage(object e)
{
return ((System.Exception) e).Message;
}
/// <summary>
/// Shows an OK-only box and blocks until the user closes it.
/// </summary>
internal static System.Windows.Forms.DialogResult ShowMessage(object e)
{
return System.Windows.Forms.MessageBox.Show( (string) e);
}
internal static int GetProgressMaximum(object e)
{
return ((ProgressBar)e).Maximum;
}
internal static int GetProgressValue(object e)
{
return ((ProgressBar)e).Value;
}
/// <summary>
/// Array covariance means a string[] also passes the object[] cast.
/// </summary>
internal static object ConcatObjects2(object e)
{
return string.Concat((object[])e);
}

internal static object GetStartPoint(object e)
{
return ((ToCAD.Entity)e).StartPoint;
}
internal static object GetEndPoint(object e)
{
return ((ToCAD.Entity)e).EndPoint;
}
#endregion ToCAD methods
}
}
namespace Publics
{
public partial class Acad : Methods
{
#region General Built-in classes
/// <summary>
/// Sorts in place in ascending order; SortDoubleList and ReverseIntList also change the list they
/// receive.
/// </summary>
internal static void SortIntList(object e)
{
((List<System.Int32>)e).Sort();
}
internal static int GetIntListCount(object e)
{
return ((List<System.Int32>)e).Count;
}
internal static void ListRemoveAt(object e, int i)
{
((List<System.Int32>)e).RemoveAt(i);
}
/// <summary>
/// Reversing after SortIntList gives descending order.
/// </summary>
internal static void ReverseIntList(object e)
{
((List<System.Int32>)e).Reverse();
}
/// <summary>
/// Returns the new DataColumn; a name already in the collection throws DuplicateNameException.
/// </summary>
internal static object AddDataColumn(object e, object i)
{
return ((System.Data.DataColumnCollection)e).Add( (string)i);
}
internal static int GetRowListCount(object e)
{
return ((List<System.String[]>)e).Count;
}
/// <summary>
/// Math.Round rounds halves to even: 2.5 gives 2 and 3.5 gives 4.
/// </summary>
internal static double RoundValue(Double e)
{
return System.Math.Round(e);
}
internal static int MinValue(int e, int i)
{
return System.Math.Min(e, i);
}
/// <summary>
/// A missing key yields null rather than an exception.
/// </summary>
internal static object GetHashtableValue(object e,object i)
{
return ((System.Collections.Hashtable)e)[i];
}
internal static void SortDoubleList(object e)
{
((List<System.Double>)e).Sort();
}
internal static int GetDoubleListCount(object e)
{
return ((List<System.Double>)e).Count;
}
internal static int MaxValue(int e, int i)
{
return System.Math.Max(e, i);
}
internal static void SetXData(object e, object i, object l)
{
((ToCAD.Entity)e).SetXData((string)i, (object[])l);
}
internal static double GetArea(object e)
{
return ((ToCAD.Entity)e).Area;
}
internal static object MatchPattern(object e, object i)
{
return ((System.Text.RegularExpressions.Regex)e).Match((string)i);
}
internal static object GetNextMatch(object e)
{
return ((System.Text.RegularExpressions.Match)e).NextMatch();
}
/// <summary>
/// Works on a Match too, since Match derives from Group, so it tests results from MatchPattern and
/// GetNextMatch.
/// </summary>
internal static bool IsGroupSuccess(object e)
{
return  ((System.Text.RegularExpressions.Group)e).Success;
}
internal static object JoinStrings2(object e, object i)
{
return System.String.Join((string)e, (string[])i);
}
/// <summary>
/// Val reads only the leading number and ignores the culture: "12.5m" gives 12.5 and "abc" gives 0.
/// </summary>
internal static double ParseVal(object e)
{
return Microsoft.VisualBasic.Conversion.Val((string)e);
}

#endregion General Built-in classes
}
}
namespace Publics
{
public partial class Acad : Methods
{
#region Valores Calculos

/// <summary>
/// Unlike ParseVal, this follows the current culture and throws FormatException on text such as
/// "12.5m".
/// </summary>
internal static double ParseDouble(object e)
{
return double.Parse((string) e);
}
internal static double GetConstantWidth(object e)
{
return ((ToCAD.Entity)e).ConstantWidth;
}
internal static double GetThickness(object e)
{
return ((ToCAD.Entity)e).Thickness;
}
/// <summary>
/// Halves also round to even here: (1.25, 1) gives 1.2.
/// </summary>
internal static double RoundDigits(double e, int i)
{
return System.Math.Round(e, i);
}
#endregion Valores Calculos
}
}
namespace Publics
{
public partial class Acad : Methods
{
#region String manipulation 
/// <summary>
/// A length beyond the string returns the whole string: ("ABCDEF", 2) gives "AB" and ("AB", 5)
/// gives "AB".
/// </summary>
internal static object GetLeftText(object e, int i)
{
return Microsoft.VisualBasic.Strings.Left((string) e,  i);
}
/// <summary>
/// ("ABCDEF", 2) gives "EF".
/// </summary>
internal static object GetRightText(object e, int i)
{
return Microsoft.VisualBasic.Strings.Right((string) e,  i);
}
internal static int GetStringListCount(object e)
{
return ((List<System.String>)e).Count;
}
/// <summary>
/// Counts the entries of a list of double arrays.
/// </summary>
internal static int GetArrayListCount(object e)
{
return ((List<System.Double[]>)e).Count;
}
#endregion String manipulation 
}
}
namespace Publics
{
public partial class Acad : Methods
{
#region Points manipulation
internal static object GetCoordinate(object e, int i)
{
return ((ToCAD.Entity)e).get_Coordinate(i);
}
internal static ToCAD.Entity.acAlignment GetAlignment(object e)
{
return ((ToCAD.Entity)e).Alignment;
}
internal static void SetAlignment(object e, ToCAD.Entity.acAlignment i)
{
((ToCAD.Entity)e).Alignment = i;
}
internal static double GetLength2(object e)
{
return ((ToCAD.Entity)e).Length;
}
internal static bool IsClosed(object e)
{
return ((ToCAD.Entity)e).Closed;
}
internal static object GetBoundingBox2(object e)
{
return ((ToCAD.Entity)e).GetBoundingBox();
}
internal static double GetAngle(object e)
{
return ((ToCAD.Entity)e).Angle;
}

#endregion Points manipulation

}
}
namespace Publics
{
public partial class Acad : Methods
{
#region Numeric
/// <summary>
/// The value l is the start index in the destination: copying 3 elements into a 5-element array at
/// index 2 fills indexes 2 to 4, and at index 3 it throws.
/// </summary>
internal static void CopyArrayTo(object e, object i, int l)
{
((System.Array)e).CopyTo((System.Array)i, (int)l);
}
/// <summary>
/// Fills the array in place from the static data behind the field handle, so the array's element
/// type and length must match that data.
/// </summary>
internal static void InitializeArray(object e, System.RuntimeFieldHandle i)
{
System.Runtime.CompilerServices.RuntimeHelpers.InitializeArray((System.Array)e, i);
}
#endregion  Numeric
}
}
