/*
 * Marker attribute with no members, applicable only to methods.
 */
using System;

namespace Snow
{
    [AttributeUsage(AttributeTargets.Method)]
    public class LoadingEvent : Attribute
    {
    }
}
