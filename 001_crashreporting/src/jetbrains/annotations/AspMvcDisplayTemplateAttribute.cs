/*
 * Memberless marker attribute that may be applied only to parameters.
 */
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.Parameter)]
  public sealed class AspMvcDisplayTemplateAttribute : Attribute
  {
  }
}
