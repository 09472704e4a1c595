// Stand-in of the native layer (Module1*.cs, a decompiled OpenGL/C++ library that can't be built):
// only the members Snow's managed files call, in managed code. OpenGL and window-context calls do
// nothing; the grip quads go to the current screen renderer; text for the cursor is rendered by GDI+.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Snow;

public struct HDC__ { }
public struct HGLRC__ { }
public struct HIMC__ { }

namespace CALVITOR
{
    public struct PolyLine2d { }
}

internal static unsafe class Module1
{
    /// <summary>The renderer SnowDraw.Draw is painting with; grips draw through it.</summary>
    internal static Geometry Screen;
    /// <summary>Set between bfs and bfr: the entity being drawn is selected.</summary>
    internal static bool Selected;
    internal static HIMC__* vh;
    internal static int vj;
    internal static double vi = 1.0;
    static List<Point2d> quad = new List<Point2d>();
    static Color quadColor;

    internal static int abs(int v) { return Math.Abs(v); }
    internal static double fabs(double v) { return Math.Abs(v); }
    internal static double sin(double v) { return Math.Sin(v); }
    internal static double cos(double v) { return Math.Cos(v); }
    internal static double acos(double v) { return Math.Acos(Math.Max(-1.0, Math.Min(1.0, v))); }
    internal static double AbsoluteValue(double v) { return Math.Abs(v); }

    internal static void free(void* p)
    {
        if (p != null)
            Marshal.FreeHGlobal((IntPtr)p);
    }

    internal static void delete(void* p) { free(p); }

    /// <summary>Renders txt to a w×h buffer of RGBA floats (0..1), top row first.</summary>
    internal static float* ayq(string txt, ref int w, ref int h)
    {
        using (Font f = new Font(FontFamily.GenericSansSerif, 9f))
        {
            Size s = TextRenderer.MeasureText(txt, f);
            w = Math.Max(1, s.Width);
            h = Math.Max(1, s.Height);
            using (Bitmap bm = new Bitmap(w, h))
            {
                using (Graphics g = Graphics.FromImage(bm))
                {
                    g.Clear(Color.FromArgb(60, 60, 60));
                    g.DrawString(txt, f, Brushes.White, 0, 0);
                }
                float* p = (float*)Marshal.AllocHGlobal(w * h * 4 * sizeof(float));
                for (int y = 0; y < h; y++)
                    for (int x = 0; x < w; x++)
                    {
                        Color c = bm.GetPixel(x, y);
                        float* q = p + (y * w + x) * 4;
                        q[0] = c.R / 255f; q[1] = c.G / 255f; q[2] = c.B / 255f; q[3] = c.A / 255f;
                    }
                return p;
            }
        }
    }

    /// <summary>Index of the entity's type name in the list, added when absent.</summary>
    internal static int ayn(List<string> names, Entity e)
    {
        string n = e.GetType().FullName;
        int i = names.IndexOf(n);
        if (i < 0)
        {
            names.Add(n);
            i = names.Count - 1;
        }
        return i;
    }

    internal static void bfs() { Selected = true; }
    internal static void bfr() { Selected = false; }

    internal static void glColor3ub(byte r, byte g, byte b) { quadColor = Color.FromArgb(r, g, b); }
    internal static void glBegin(uint mode) { quad.Clear(); }
    internal static void glVertex2d(double x, double y) { quad.Add(new Point2d(x, y)); }

    internal static void glEnd()
    {
        if (Screen == null)
            return;
        Screen.SetColor(quadColor);
        Screen.FillPolyline(quad);
    }

    internal static HGLRC__* wglCreateContext(HDC__* dc) { return null; }
    internal static int wglMakeCurrent(HDC__* dc, HGLRC__* rc) { return 0; }
    internal static void glDeleteLists(uint list, int range) { }
    internal static HDC__* GetDC(int hwnd) { return null; }
    internal static HGLRC__* bfu(HDC__* dc) { return null; }
    internal static HIMC__* ImmGetContext(int hwnd) { return null; }
    internal static HIMC__* ImmAssociateContext(int hwnd, HIMC__* himc) { return null; }
    internal static void aym(CALVITOR.PolyLine2d* p, uint flag) { }

    internal static short GetAsyncKeyState(int key)
    {
        return (short)((Control.ModifierKeys & Keys.Shift) != 0 ? -32768 : 0);
    }

    /// <summary>Virtual key to its character code (mode 2).</summary>
    internal static uint MapVirtualKeyW(uint key, uint mode)
    {
        if (key >= 0x60 && key <= 0x69)
            return key - 0x30;
        switch (key)
        {
            case 0xBE: case 0x6E: return '.';
            case 0xBD: case 0x6D: return '-';
            case 0xBB: case 0x6B: return '+';
            case 0xBC: return ',';
            case 0x6A: return '*';
            case 0xBF: case 0x6F: return '/';
        }
        return key;
    }

    /// <summary>Only the click (0x201) that wakes the canvas is sent: it takes the focus.</summary>
    internal static int SendMessage(int hwnd, int msg, int w, int l)
    {
        Control c = Control.FromHandle((IntPtr)hwnd);
        if (c != null)
            c.Focus();
        return 0;
    }
}
