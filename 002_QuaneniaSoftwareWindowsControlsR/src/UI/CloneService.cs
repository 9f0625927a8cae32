using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using QuaneniaSoftware.Windows.Controls.Ribbon.Controls;
using System.Windows.Controls.Primitives;

namespace QuaneniaSoftware.Windows.Controls.Ribbon.UI {
	/// <summary>
	/// Offers services related to the deep cloning of dependency objects.
	/// </summary>
	public static partial class CloneService {

		private static Dictionary<WeakReference, List<WeakReference>> cloneItemMapping = new Dictionary<WeakReference, List<WeakReference>>();

		// Register routed events
		/// <summary>
		/// Identifies the clone creating event.
		/// </summary>
		public static readonly RoutedEvent CloneCreatingEvent = EventManager.RegisterRoutedEvent("CloneCreating", RoutingStrategy.Bubble, typeof(EventHandler<DependencyObjectItemRoutedEventArgs>), typeof(CloneService));

		/// <summary>
		/// Identifies the clone created event.
		/// </summary>
		public static readonly RoutedEvent CloneCreatedEvent = EventManager.RegisterRoutedEvent("CloneCreated", RoutingStrategy.Bubble, typeof(EventHandler<DependencyObjectItemRoutedEventArgs>), typeof(CloneService));

		/// <summary>
		/// Identifies the clone disposed event.
		/// </summary>
		public static readonly RoutedEvent CloneDisposedEvent = EventManager.RegisterRoutedEvent("CloneDisposed", RoutingStrategy.Bubble, typeof(EventHandler<DependencyObjectItemRoutedEventArgs>), typeof(CloneService));

		// Register the attached properties
		private static readonly DependencyPropertyKey ClonedSourceReferencePropertyKey = DependencyProperty.RegisterAttachedReadOnly("ClonedSourceReference", typeof(WeakReference), typeof(CloneService), new FrameworkPropertyMetadata());
		
		/// <summary>
		/// Identifies the <see cref="CanCloneToQuickAccessToolBarProperty"/> attached dependency property.
		/// </summary>
		public static readonly DependencyProperty CanCloneToQuickAccessToolBarProperty = DependencyProperty.RegisterAttached("CanCloneToQuickAccessToolBar", typeof(bool), typeof(CloneService), new FrameworkPropertyMetadata(false));

		private static readonly DependencyProperty ClonedSourceReferenceProperty = ClonedSourceReferencePropertyKey.DependencyProperty;

		internal static bool GetCanClone(DependencyObject obj) {
			return (GetCanCloneToQuickAccessToolBar(obj) && CanClone(obj));
		}

		private static object PerformCloneRecurse(DependencyObject source, Hashtable visitedObjects) {
			// Return existing object from cache table
			if (visitedObjects.ContainsKey(source)) return visitedObjects[source];

			// Create clone
			ICloneable cloneableSource = source as ICloneable;
			if (cloneableSource != null) {
				object clonedObject = cloneableSource.Clone();
				visitedObjects[source] = clonedObject;
				return clonedObject;
			}

			object clone = Activator.CreateInstance(source.GetType());
			if (clone == null) return null;

			// Cache it
			DependencyObject cloneObject = clone as DependencyObject;
			visitedObjects[source] = clone;

			// Clone child dependency objects as dependency properties (if DependencyObject value is Local)
			PropertyDescriptorCollection propertyDescriptors = TypeDescriptor.GetProperties(source);
			if (propertyDescriptors == null) return clone;
			foreach (PropertyDescriptor propertyDescriptor in propertyDescriptors) {
				DependencyPropertyDescriptor dependencyPropertyDescriptor = DependencyPropertyDescriptor.FromProperty(propertyDescriptor);
				if (dependencyPropertyDescriptor != null) {
					if (cloneObject == null) continue;

					// Only clone if the dependency property value is local
					DependencyPropertyValueSource valueSource = DependencyPropertyHelper.GetValueSource(source, dependencyPropertyDescriptor.DependencyProperty);
					if (valueSource.BaseValueSource != BaseValueSource.Local) continue;
					if (dependencyPropertyDescriptor.IsReadOnly) continue;

					object dependencyPropertyValue = dependencyPropertyDescriptor.GetValue(source);
					if (dependencyPropertyValue != null) {
						// Special handling of the ItemsSource property of ItemsControl
						if (dependencyPropertyDescriptor.DependencyProperty == ItemsControl.ItemsSourceProperty) {
							PopupGallery popupGallery = source as PopupGallery;
							if (popupGallery != null) {
								// Only take over an items source if it's not our 'categorized' one
								if (popupGallery.IsCategorized) continue;
							}
						}

						// Special handling of the ContextMenu property of FrameworkElement
						IControlFlagsProvider flagsProvider = source as IControlFlagsProvider;
						if (dependencyPropertyDescriptor.DependencyProperty == FrameworkElement.ContextMenuProperty) {
							if (flagsProvider != null) {
								if (flagsProvider.GetFlags().IsSet(RibbonControlService.ControlFlags.ContextMenu)) continue;
							}
						}
					}

					object cloneValue = PerformCloneRecurse(source, dependencyPropertyValue, visitedObjects);
					if (cloneValue != null) cloneObject.SetValue(dependencyPropertyDescriptor.DependencyProperty, cloneValue);
				}
				else if ((propertyDescriptor.IsReadOnly) && (typeof(IList).IsAssignableFrom(propertyDescriptor.PropertyType))) {
					// Don't copy the items of a data-bound items control
					ItemsControl sourceItemsControl = source as ItemsControl;
					if ((typeof(ItemCollection).IsAssignableFrom(propertyDescriptor.PropertyType)) && (sourceItemsControl != null) && (sourceItemsControl.ItemsSource != null)) continue;

					IList inputCollection = propertyDescriptor.GetValue(source) as IList;
					IList outputCollection = propertyDescriptor.GetValue(clone) as IList;

					if ((inputCollection != null) && (outputCollection != null)) {
						foreach (object item in inputCollection) {
							object cloneValue = PerformCloneRecurse(source, item, visitedObjects);
							if (cloneValue != null) outputCollection.Add(cloneValue);
						}
					}
				}
			}

			return clone;
		}

		private static DependencyObject PerformCloneItem(DependencyObject source, Hashtable visitedObjects) {
			// Raise CloneCreating event
			DependencyObjectItemRoutedEventArgs cloningArgs = new DependencyObjectItemRoutedEventArgs(null);
			cloningArgs.RoutedEvent = CloneService.CloneCreatingEvent;
			cloningArgs.Source = source;
			UIElement element = source as UIElement;
			if (element != null) element.RaiseEvent(cloningArgs);

			// Create the clone if no handler supplied one
			if (cloningArgs.Item == null) cloningArgs.Item = PerformCloneRecurse(source, visitedObjects) as DependencyObject;

			// Raise CloneCreated event
			cloningArgs.RoutedEvent = CloneService.CloneCreatedEvent;
			cloningArgs.Source = source;
			if (element != null) element.RaiseEvent(cloningArgs);

			if (cloningArgs.Item != null) {
				// Track a weak reference to the source
				WeakReference cloneReference = GetClonedSourceReference(source);
				if (cloneReference == null) {
					cloneReference = new WeakReference(source);
					SetClonedSourceReference(source, cloneReference);
				}
				List<WeakReference> clonedObjects = null;
				cloneItemMapping.TryGetValue(cloneReference, out clonedObjects);
				if (clonedObjects == null) {
					clonedObjects = new List<WeakReference>();
					cloneItemMapping[cloneReference] = clonedObjects;
				}

				// Track weak reference to the clone
				clonedObjects.Add(new WeakReference(cloningArgs.Item));
				SetClonedSourceReference(cloningArgs.Item, cloneReference);
			}

			// Return the item
			return cloningArgs.Item;
		}

		/// <summary>
		/// Gets the <see cref="WeakReference"/> to the source object for a clone object.
		/// </summary>
		/// <param name="obj">The object for which to return the <see cref="WeakReference"/> to the source object from which it was cloned.</param>
		/// <returns>The <see cref="WeakReference"/> to the source object for a clone object.</returns>
		public static WeakReference GetClonedSourceReference(DependencyObject obj) {
			if (obj == null) throw new ArgumentNullException("obj");
			return (WeakReference)obj.GetValue(ClonedSourceReferenceProperty);
		}

		/// <summary>
		/// Sets the <see cref="WeakReference"/> to the source object for a clone object.
		/// </summary>
		/// <param name="obj">The object for which to set the <see cref="WeakReference"/> to the source object from which it was cloned.</param>
		/// <param name="value">The <see cref="WeakReference"/> to the source object for a cloned object.</param>
		public static void SetClonedSourceReference(DependencyObject obj, WeakReference value) {
			if (obj == null) throw new ArgumentNullException("obj");
			obj.SetValue(ClonedSourceReferencePropertyKey, value);
		}

		private static object PerformCloneRecurse(object sourceParent, object itemValue, Hashtable visitedObjets) {
			if (itemValue == null) return null;

			// Only clone logical children of the source
			DependencyObject itemObject = itemValue as DependencyObject;
			if (itemObject == null) return itemValue;
			if (LogicalTreeHelper.GetParent(itemObject) != sourceParent) return itemValue;

			// Check if object can be cloned
			if (CanClone(itemObject)) return PerformCloneItem(itemObject, visitedObjets);
			return null;
		}

		internal static UIElement FindMatchingControl(Ribbon ribbon, UIElement source) {
			foreach (UIElement control in ribbon.QuickAccessToolBarItems) {
				if (GetCloneSource(control) == source) return control;
				if ((control.GetType() == source.GetType()) && (RibbonControlService.GetId(source) != null) && (RibbonControlService.GetId(control) == RibbonControlService.GetId(source))) return control;
			}

			return null;
		}

		/// <summary>
		/// Gets whether the <see cref="DependencyObject"/> can be cloned.
		/// </summary>
		/// <param name="obj">The <see cref="DependencyObject"/> for which to return whether it can be cloned.</param>
		/// <returns>true if the <see cref="DependencyObject"/> can be cloned; otherwise, false.</returns>
		public static bool CanClone(DependencyObject obj) {
			if (IsAClone(obj)) return false;  // Not yet supporting cloning of clones
			if (obj is ICloneable) return true;
			return (obj.GetType().GetConstructor(BindingFlags.Public | BindingFlags.Instance, null, Type.EmptyTypes, null) != null);
		}

		/// <summary>
		/// Returns whether the given dependency object should be included in clone services.
		/// </summary>
		/// <param name="obj">The source <see cref="DependencyObject"/>.</param>
		/// <returns>Returns whether the given dependency object should be included in clone services.</returns>
		public static bool GetCanCloneToQuickAccessToolBar(DependencyObject obj) {
			if (obj == null) throw new ArgumentNullException("obj");
			return (bool)obj.GetValue(CanCloneToQuickAccessToolBarProperty);
		}

		/// <summary>
		/// Sets whether the given dependency object should be included in clone services.
		/// </summary>
		/// <param name="obj">The source <see cref="DependencyObject"/>.</param>
		/// <param name="value">Whether the given dependency object should be included in clone services.</param>
		public static void SetCanCloneToQuickAccessToolBar(DependencyObject obj, bool value) {
			if (obj == null) throw new ArgumentNullException("obj");
			obj.SetValue(CanCloneToQuickAccessToolBarProperty, value);
		}

		/// <summary>
		/// Deeply clones the given dependency object and its dependency property values.
		/// </summary>
		/// <param name="source">The source <see cref="DependencyObject"/>.</param>
		/// <returns>A deep clone of the given dependency object and its dependency property values.</returns>
		/// <exception cref="System.ArgumentException"><paramref name="source"/> cannot be cloned.</exception>
		public static DependencyObject CreateClone(DependencyObject source) {
			if (!CanClone(source)) throw new ArgumentException("The source object cannot be deeply cloned.");
			return PerformCloneItem(source, new Hashtable());
		}

		/// <summary>
		/// Disposes of a clone of a <see cref="DependencyObject"/>.
		/// </summary>
		/// <param name="clone">The cloned <see cref="DependencyObject"/>.</param>
		public static void DisposeClone(DependencyObject clone) {
			// Recurse into child objects
			foreach (object item in LogicalTreeHelper.GetChildren(clone)) {
				DependencyObject itemDependencyObject = item as DependencyObject;
				if (itemDependencyObject != null) DisposeClone(itemDependencyObject);
			}

			if (!IsAClone(clone)) return;

			// Don't try to raise events on objects that don't exist anymore
			WeakReference cloneSourceReference = CloneService.GetClonedSourceReference(clone);
			DependencyObject cloneSource = null;
			if (cloneSourceReference.IsAlive) cloneSource = cloneSourceReference.Target as DependencyObject;

			// Remove the tracked clone
			List<WeakReference> clonedObjects = null;
			if ((cloneItemMapping.TryGetValue(cloneSourceReference, out clonedObjects)) && (clonedObjects != null))
			{
				for (int i = clonedObjects.Count - 1; i >= 0; i--) {
					if ((!clonedObjects[i].IsAlive) || (clonedObjects[i].Target == clone)) clonedObjects.RemoveAt(i);
				}

				if (clonedObjects.Count == 0) {
					// Remove the tracked clone
					cloneItemMapping.Remove(cloneSourceReference);

					// Remove the mapping to the clone
					if (cloneSourceReference.IsAlive) ((DependencyObject)cloneSourceReference.Target).ClearValue(ClonedSourceReferencePropertyKey);
				}
			}

			// Raise events
			UIElement cloneSourceControl = cloneSource as UIElement;
			if (cloneSourceControl != null) {
				// Note that the clone is no longer valid
				DependencyObjectItemRoutedEventArgs args = new DependencyObjectItemRoutedEventArgs(cloneSource);
				args.RoutedEvent = CloneService.CloneDisposedEvent;
				args.Source = cloneSource;
				args.Item = clone;
				cloneSourceControl.RaiseEvent(args);
			}
		}

		/// <summary>
		/// Gets the source object from which the clone was cloned.
		/// </summary>
		/// <param name="obj">The clone object for which to return the source object from which it was cloned.</param>
		/// <returns>The source object from which the clone was cloned.</returns>
		public static DependencyObject GetCloneSource(DependencyObject obj) {
			WeakReference sourceRef = GetClonedSourceReference(obj);
			if ((sourceRef != null) && (sourceRef.IsAlive) && (sourceRef.Target != obj)) return sourceRef.Target as DependencyObject;
			return null;
		}

		/// <summary>
		/// Returns a list of clones for a source object.
		/// </summary>
		/// <param name="obj">The object for which to return a list of clones for.</param>
		/// <returns>The collection of clones.</returns>
		public static ICollection<DependencyObject> GetClones(DependencyObject obj) {
			WeakReference cloneSourceReference = GetClonedSourceReference(obj);
			List<DependencyObject> clones = new List<DependencyObject>();
			if ((cloneSourceReference != null) && (cloneSourceReference.IsAlive) && (cloneSourceReference.Target == obj)) {
				List<WeakReference> keytedClones = null;
				if ((cloneItemMapping.TryGetValue(cloneSourceReference, out keytedClones)) && (keytedClones != null)) {
					for (int i = keytedClones.Count - 1; i >= 0; i--) {
						if (!keytedClones[i].IsAlive) keytedClones.RemoveAt(i);
					}
					if (keytedClones.Count == 0) {
						cloneItemMapping.Remove(cloneSourceReference);
						obj.ClearValue(ClonedSourceReferencePropertyKey);
					}
					foreach (WeakReference cloneObject in keytedClones) clones.Add((DependencyObject)cloneObject.Target);
				}
			}
			return clones;
		}

		/// <summary>
		/// Returns whether the given object has clones.
		/// </summary>
		/// <param name="obj">The object for which to return whether it has clones.</param>
		/// <returns>true if the object has at least one clone; otherwise, false.</returns>
		public static bool HasClones(DependencyObject obj) {
			ICollection<DependencyObject> clones = GetClones(obj);
			return clones.Count > 0;
		}

		/// <summary>
		/// Returns whether the given object is a clone.
		/// </summary>
		/// <param name="obj">The object for which to return whether it is a clone.</param>
		/// <returns>true if the object is a clone; otherwise, false.</returns>
		public static bool IsAClone(DependencyObject obj) {
			// Retrieve a weak reference to the clone source
			WeakReference cloneSourceReference = GetClonedSourceReference(obj);
			if (cloneSourceReference != null) {
				if (cloneSourceReference.IsAlive)
					return (cloneSourceReference.Target != obj);
				else
					return true;
			}
			return false;
		}
	}
}
