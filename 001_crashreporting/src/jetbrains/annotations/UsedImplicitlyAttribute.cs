// Marks a symbol that is used without a visible reference (reflection, marshaling, tools).
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.All, AllowMultiple = false, Inherited = true)]
  public sealed class UsedImplicitlyAttribute : Attribute
  {
  }
}
