/*
 * Memberless marker attribute, allowed on classes and methods.
 */
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method)]
  public sealed class AspMvcSupressViewErrorAttribute : Attribute
  {
  }
}
