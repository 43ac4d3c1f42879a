/*
 * Builds 200 ms storyboards that slide an element horizontally by animating the X offset of its
 * TranslateTransform render transform. Instance hands out a new factory on every read, and each
 * GetAnimation call returns a new storyboard that has not been started.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;

namespace Selvolio.Shared.View.Controls
{
    internal class AnimationFactory
    {
        #region instance

        public static AnimationFactory Instance => new AnimationFactory();

        #endregion

        /// <summary>
        /// Note the argument order: to comes before from, so GetAnimation(el, 0, 300) slides el
        /// from X=300 back to 0 with an exponential ease-out.
        /// </summary>
        public Storyboard GetAnimation(DependencyObject target, double to, double from)
        {
            var animation = new Storyboard();

            // The path only resolves if the target's RenderTransform is a TranslateTransform.
            Storyboard.SetTargetProperty(animation,
                new PropertyPath("(TextBlock.RenderTransform).(TranslateTransform.X)"));

            Storyboard.SetTarget(animation, target);

            var translateXAnimation = new DoubleAnimationUsingKeyFrames();
            var first = new EasingDoubleKeyFrame(from)
            {
                EasingFunction =
                    new ExponentialEase() { EasingMode = EasingMode.EaseOut },
                KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(0))
            };
            var second = new EasingDoubleKeyFrame(to)
            {
                EasingFunction =
                    new ExponentialEase() { EasingMode = EasingMode.EaseOut },
                KeyTime = KeyTime.FromTimeSpan(TimeSpan.FromMilliseconds(200))
            };

            translateXAnimation.KeyFrames.Add(first);
            translateXAnimation.KeyFrames.Add(second);

            animation.Children.Add(translateXAnimation);

            return animation;
        }
    }
}
