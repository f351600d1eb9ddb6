// Marks an attribute whose targets count as used implicitly.
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = true)]
  public sealed class MeansImplicitUseAttribute : Attribute
  {
  }
}
