/*
 * Pixel-shader effect that draws its input through a shader loaded from this assembly's resources.
 * All instances share one PixelShader, whose source URI is set once in the static constructor. The
 * input brush is sampler register 0.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Effects;

namespace Selvolio.Shared.View.Effects
{
    public class MonochromeEffect : ShaderEffect
    {
        public static readonly DependencyProperty InputProperty = ShaderEffect.RegisterPixelShaderSamplerProperty("Input", typeof(MonochromeEffect), 0);

        public MonochromeEffect()
        {
            PixelShader = pixelShader;
            // Pushes the current Input value to the shader so sampler 0 is set from the start.
            UpdateShaderValue(InputProperty);
        }

        /// <summary>
        /// Static field initializers run before the static constructor body, so this object exists
        /// when UriSource is assigned.
        /// </summary>
        static PixelShader pixelShader = new PixelShader();

        [Browsable(false)]
        public Brush Input
        {
            get
            {
                return ((Brush)(this.GetValue(InputProperty)));
            }
            set
            {
                this.SetValue(InputProperty, value);
            }
        }

        static MonochromeEffect()
        {
            pixelShader.UriSource = MakePackUri("Resources/Shaders/Monochrome.ps");
        }

        public static Uri MakePackUri(string relativeFile)
        {
            string uriString = typeof(MonochromeEffect).Assembly.ToString().Split(',')[0];
            return new Uri("pack://application:,,,/" + uriString + ";component/" + relativeFile);
        }
    }
}
