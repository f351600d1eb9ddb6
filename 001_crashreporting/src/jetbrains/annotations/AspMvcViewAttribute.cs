/*
 * Marker deriving from PathReferenceAttribute, allowed on methods and parameters, adding nothing.
 */
using System;

namespace crashreporting.jetbrains.annotations
{
  [AttributeUsage(AttributeTargets.Method | AttributeTargets.Parameter)]
  public sealed class AspMvcViewAttribute : PathReferenceAttribute 
  {
  }
}
