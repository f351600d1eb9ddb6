/*
 * Memberless marker attribute, allowed on properties and parameters.
 */
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.Property | AttributeTargets.Parameter)]
  public sealed class AspMvcActionSelectorAttribute : Attribute 
  {
  }
}
