''' <summary>Contenido revisado de la ayuda original de PelbeTor.</summary>
Module LegacyHelpContent
    ''' <summary>
    ''' Builds the full set of help topics as one array literal. Every call allocates a new array
    ''' and new topic and section objects, so a caller that changes the result does not affect later
    ''' calls. The text is fixed at compile time and is not read from resources or the current
    ''' culture. It therefore stays Spanish whatever language the application is set to. The array
    ''' has no dependence on input and takes no arguments. It cannot be empty, and it contains no
    ''' null entries because every element is built with New.
    ''' </summary>
    Friend Function BuildTopics() As LegacyHelpTopic()
        ' The array holds 29 topics, and each has a distinct first argument. Every string in a
        ' RelatedKeys list matches the first argument of another topic in this array, so that
        ' argument serves as the topic's lookup key. Adding, renaming or removing a topic means
        ' checking the RelatedKeys lists that name it. Most lists name four topics, "plot" names
        ' three and "troubleshoot" names five. The third argument repeats across topics as a group
        ' label, and topics with the same label are not always adjacent: "tainhe" shares "Primeros
        ' pasos" with the first two. The fifth argument is one space-separated string of search
        ' words.
        Return New LegacyHelpTopic() {
            New LegacyHelpTopic("start", "Recorrido de trabajo", "Primeros pasos", "Del espectro Bruker al ajuste, la difusión y los modelos de forma y tamaño.",
                "inicio primeros pasos guía rápida flujo análisis DOSY RMN NMR", {
                New HelpSection("Antes de empezar", {"Ten disponibles las adquisiciones procesadas, sus parámetros y la información del patrón. Trabaja con una copia cuando estés revisando un experimento histórico.", "La ayuda se consulta sin conexión y no modifica el análisis abierto."}),
                New HelpSection("El recorrido, paso a paso", {"1. Elige la carpeta de trabajo e importa el experimento Bruker. Recorre sus adquisiciones en el árbol.", "2. Selecciona las resonancias y abre Atenuación y difusión. Revisa las señales, los puntos y el ajuste.", "3. Pulsa Continuar a difusión. Comprueba muestra, patrón, núcleo, secuencia y gradiente.", "4. Revisa Forma y tamaño y, después, las geometrías y métodos de Wirtz y Chen."}),
                New HelpSection("Qué debes comprobar", {"El selector Resonancia determina qué señal estás examinando. Fluido, temperatura, viscosidad y fricción se comparten entre los apartados científicos.", "Antes de guardar o exportar, identifica la señal, las exclusiones y las condiciones utilizadas."}),
                New HelpSection("Si estás retomando un análisis", {"Comprueba las rutas, la versión del patrón y los parámetros. Un resultado reproducible con el mismo catálogo no confirma por sí solo una calibración nueva."})
            }) With {
                .RelatedKeys = {"bruker", "fit", "diffusion", "tainhe"}
            },
            New LegacyHelpTopic("workspace", "Carpeta de trabajo", "Primeros pasos", "Guardar y recuperar las carpetas de este equipo sin usuario ni contraseña.",
                "path ruta directorio carpeta unidad ubicación equipo PC identificador MAC modelo guardar recuperar", {
                New HelpSection("Qué muestra el selector", {"Carpeta de trabajo muestra la ubicación actual. La lista y la última carpeta se guardan localmente con el identificador de este PC, sin iniciar sesión.", "La ficha del equipo muestra su modelo y sus direcciones MAC. La MAC sirve para reconocerlo; cambiar de adaptador o de red no cambia su identificador estable ni pierde la carpeta."}),
                New HelpSection("Elegir o gestionar", {"1. Pulsa Elegir carpeta… para seleccionar y registrar una ubicación disponible en este equipo.", "2. Usa Gestionar para abrir Configuración y consultar las carpetas, el ID, el modelo y la MAC de este equipo.", "3. Revisa la ubicación completa antes de importar. El selector permite volver a una carpeta registrada.", "Elegir o añadir una carpeta la registra inmediatamente. Cambiar la carpeta actual recarga el árbol y limpia la selección del visor principal; termina antes la revisión de tus selecciones."}),
                New HelpSection("Al cambiar de equipo", {"Cada equipo conserva su propia selección. Guardar una carpeta no copia las adquisiciones ni sincroniza rutas con la nube.", "Abrir la aplicación recupera visiblemente la última ruta; no implica que se hayan importado de nuevo todas sus adquisiciones."}),
                New HelpSection("Si la ruta no existe", {"La selección guardada se conserva aunque una unidad esté desconectada. Comprueba la unidad, la carpeta compartida y los permisos antes de cargar; elige otra ubicación si hace falta."})
            }) With {
                .RelatedKeys = {"bruker", "settings", "session", "backup"}
            },
            New LegacyHelpTopic("bruker", "Importar un experimento Bruker", "Datos y espectro", "Localizar los datos procesados y comprobar que el espectro se ha leído.",
                "importación Bruker pdata 1r procs acqus archivos espectro", {
                New HelpSection("Archivos que necesita la lectura", {"La lectura histórica utiliza los datos procesados de pdata\1\1r y los parámetros de procs y acqus. No basta con elegir una carpeta que solo contenga una imagen del espectro.", "Conserva la estructura de directorios de la adquisición y sus archivos originales."}),
                New HelpSection("Importar y revisar", {"1. Pulsa Importar Bruker y selecciona la carpeta del experimento.", "2. Expande el árbol y elige una adquisición numérica. Comprueba el eje en ppm y la señal dibujada.", "3. Recorre varias adquisiciones para comprobar que pertenecen a la misma serie antes de señalar resonancias."}),
                New HelpSection("Qué permanece fuera de la importación", {"La apertura del archivo no establece su asignación química ni confirma que el patrón de referencia sea adecuado para la adquisición.", "Los parámetros y las convenciones de lectura del proyecto se conservan; la ayuda no propone reprocesar ni sobrescribir los originales."}),
                New HelpSection("Si no aparece el espectro", {"Vuelve a la carpeta y confirma que existen 1r, procs y acqus en la estructura esperada. Comprueba que la unidad sigue disponible y que el archivo puede leerse."})
            }) With {
                .RelatedKeys = {"ramp", "select", "plot", "troubleshoot"}
            },
            New LegacyHelpTopic("ramp", "Revisar una rampa de adquisiciones", "Datos y espectro", "Confirmar la serie completa antes de seguir una resonancia y ajustar su atenuación.",
                "rampa serie gradientes adquisiciones experimentos puntos 23 orden", {
                New HelpSection("Qué es la serie que vas a analizar", {"El árbol separa las adquisiciones del experimento. El ajuste necesita que los puntos correspondan a la serie y a los parámetros que pretendes comparar.", "No mezcles adquisiciones de otra rampa por el hecho de que tengan números consecutivos."}),
                New HelpSection("Comprobación práctica", {"1. Cuenta las adquisiciones previstas y revisa la primera y la última.", "2. Recorre adquisiciones intermedias y observa la posición y la intensidad de las señales.", "3. Contrasta la selección de carpetas con los gradientes y los tiempos del experimento. Después revisa que el ajuste contenga el número esperado de puntos."}),
                New HelpSection("Posición de las señales", {"Una resonancia puede cambiar ligeramente de posición. Comprueba el punto seguido y su entorno; un máximo próximo puede pertenecer a otra señal.", "La continuidad visual ayuda a revisar la selección, pero no sustituye la identificación del experimento."}),
                New HelpSection("Ejemplo documentado", {"La reproducción Tainhe utiliza las adquisiciones 10–32: son 23 puntos. Es una selección concreta del caso registrado, no una regla para numerar todos los experimentos."})
            }) With {
                .RelatedKeys = {"bruker", "select", "fit", "tainhe"}
            },
            New LegacyHelpTopic("select", "Seleccionar resonancias", "Datos y espectro", "Señalar las resonancias y revisar su seguimiento en la serie.",
                "selección pico señal resonancia ppm máximo doble clic deshacer Ctrl Z", {
                New HelpSection("Seleccionar en el espectro", {"1. Abre la adquisición que quieres utilizar para señalar las resonancias.", "2. Activa Seleccionar resonancias y usa el doble clic sobre la señal que vas a seguir.", "3. Revisa la posición elegida y el máximo próximo antes de abrir Atenuación y difusión."}),
                New HelpSection("Corregir una selección", {"La selección conserva el comportamiento del proyecto original: el doble clic sobre una selección permite alternar su estado.", "En la ventana principal, Ctrl + Z deshace la última selección. No es un historial general para revertir cambios de catálogos o todos los pasos del análisis."}),
                New HelpSection("Qué revisar después", {"Comprueba en el ajuste que cada señal tiene sus puntos esperados y que no se ha seguido un pico vecino.", "La etiqueta abreviada de la resonancia es visual; no define una identidad química por sí sola."}),
                New HelpSection("Si el doble clic no responde como esperas", {"Amplía la región y acércate a un punto de la señal original. Restablece la vista con Inicio si has perdido su posición y vuelve a comprobar el modo de selección."})
            }) With {
                .RelatedKeys = {"plot", "ramp", "fit", "exclusion"}
            },
            New LegacyHelpTopic("plot", "Mover y ampliar las gráficas", "Datos y espectro", "Controles de zoom, desplazamiento y restauración de la vista.",
                "gráfica gráfico zoom ampliar rueda ratón ctrl alt inicio home arrastrar", {
                New HelpSection("Controles del ratón", {"Rueda: amplía o reduce la región del gráfico.", "Ctrl + botón izquierdo y arrastrar: delimita un recuadro de ampliación.", "Alt + botón izquierdo y arrastrar, o arrastrar con el botón derecho: desplaza la vista."}),
                New HelpSection("Volver a la vista completa", {"Con el gráfico activo, pulsa Inicio para restablecer su vista. Esta acción cambia los ejes mostrados, no los datos del experimento."}),
                New HelpSection("Antes de comparar curvas", {"Comprueba los títulos de los ejes y su escala. Un cambio de zoom puede hacer que curvas diferentes parezcan más parecidas o más separadas.", "En Wirtz y Chen, distingue la curva de iteraciones de la curva del factor de corrección."}),
                New HelpSection("Selección y navegación", {"El doble clic sirve a la selección del flujo original cuando estás cerca de un punto. Usa los modificadores de teclado indicados para desplazarte sin confundir esa acción con una selección."})
            }) With {
                .RelatedKeys = {"select", "fit", "correction"}
            },
            New LegacyHelpTopic("fit", "Atenuación y ajuste de puntos", "Ajuste", "Leer la recta, sus indicadores y las tablas antes de pasar a difusión.",
                "ajuste atenuación regresión recta pendiente ordenada correlación ln intensidad G2", {
                New HelpSection("Qué muestra la pantalla", {"La gráfica representa ln(I / I₀) frente a G². Las tarjetas resumen la pendiente m, la ordenada n, la correlación y los puntos incluidos.", "Señales ajustadas identifica las resonancias y sus modelos; Puntos del ajuste permite revisar la serie de la señal seleccionada."}),
                New HelpSection("Revisión recomendada", {"1. Selecciona una señal en la tabla y comprueba que la gráfica corresponde a ella.", "2. Revisa el número de puntos, su tendencia y las casillas Incluir.", "3. Comprueba los valores de m, n y |r| junto con la distribución de los puntos, no solo un indicador aislado."}),
                New HelpSection("Precisión de las tablas", {"El formato de las celdas facilita la lectura. El valor de trabajo conserva su precisión; la cantidad de cifras mostradas no es una nueva estimación de incertidumbre."}),
                New HelpSection("Continuar", {"Pulsa Continuar a difusión cuando hayas terminado la revisión. El comando utiliza las resonancias y los puntos del ajuste en la siguiente pantalla."})
            }) With {
                .RelatedKeys = {"exclusion", "fit-review", "diffusion", "units"}
            },
            New LegacyHelpTopic("exclusion", "Incluir o excluir puntos", "Ajuste", "Revisar las casillas de inclusión sin perder la trazabilidad del experimento.",
                "excluir exclusión incluir puntos anómalo atípico outlier casilla regresión", {
                New HelpSection("Dónde se cambia", {"Selecciona la señal y revisa la columna Incluir en Puntos del ajuste. La casilla determina qué puntos participan en su ajuste.", "Después de cada cambio, comprueba la gráfica, los indicadores y el recuento de puntos."}),
                New HelpSection("Cómo decidir una exclusión", {"Busca primero una causa verificable en la adquisición, el seguimiento del pico o los parámetros. Conserva el motivo y la adquisición afectada.", "No elimines puntos únicamente para aumentar |r| o conseguir el valor de difusión que esperabas."}),
                New HelpSection("Volver a incluir", {"Activa de nuevo la casilla del punto y revisa el resultado. Confirma que estás modificando la señal correcta antes de continuar."}),
                New HelpSection("Conservar los datos", {"Una exclusión de ajuste no es una instrucción para borrar la adquisición ni para sustituir sus intensidades originales. Guarda la selección y su explicación junto al análisis."})
            }) With {
                .RelatedKeys = {"fit", "fit-review", "export", "backup"}
            },
            New LegacyHelpTopic("fit-review", "Interpretar los indicadores del ajuste", "Ajuste", "Relacionar pendiente, ordenada, correlación y distribución de puntos.",
                "m n r r2 R2 correlación pendiente ordenada ajuste calidad linealidad", {
                New HelpSection("Los indicadores juntos", {"m es la pendiente de la recta mostrada; n, su ordenada. |r| es la magnitud de la correlación presentada por el ajuste.", "La pantalla también indica cuántos puntos están incluidos. Comprueba ese recuento cuando compares dos resultados."}),
                New HelpSection("Leer la gráfica", {"Observa si los puntos siguen una tendencia compatible con el modelo seleccionado. Revisa cambios de pendiente, puntos aislados y el seguimiento de la señal.", "Una correlación alta por sí sola no comprueba los gradientes, la referencia, la secuencia ni la identificación química."}),
                New HelpSection("Comparar señales", {"Selecciona cada resonancia y revisa las mismas condiciones. Una comparación necesita conocer también sus exclusiones y parámetros experimentales."}),
                New HelpSection("Antes de calcular D", {"Si una cifra no es finita o faltan resultados, revisa los puntos y las entradas. No conviertas un campo vacío en cero ni modifiques los datos originales para completar la pantalla."})
            }) With {
                .RelatedKeys = {"fit", "exclusion", "calibration", "troubleshoot"}
            },
            New LegacyHelpTopic("diffusion", "Calcular difusión", "Análisis molecular", "Revisar muestra, patrón, secuencia, gradiente y resultados de D en una misma vista.",
                "difusión diffusion D muestra patrón referencia secuencia gradiente núcleo", {
                New HelpSection("Qué debes identificar", {"Elige la resonancia que vas a revisar. Distingue Patrón de referencia de Parámetros de la muestra: son conjuntos de datos diferentes.", "Comprueba la secuencia de pulsos, la forma del gradiente y el núcleo de la muestra."}),
                New HelpSection("Pasos de revisión", {"1. Selecciona el patrón que corresponde a tu calibración y revisa sus parámetros.", "2. Contrasta los tiempos, la temperatura, la pendiente y la correlación de la muestra.", "3. Revisa las resonancias ajustadas, sus casillas Usar y la tabla Difusión calculada."}),
                New HelpSection("Cómo leer D", {"Las etiquetas expresan D en 10⁻⁹ m²/s. Por ejemplo, 0,37746 en esa columna representa 0,37746 × 10⁻⁹ m²/s.", "Temperatura se expresa en K; los tiempos se identifican junto a cada campo."}),
                New HelpSection("Antes de interpretar el resultado", {"La coherencia numérica con un catálogo no demuestra que su calibración sea transferible a un experimento nuevo. Conserva la procedencia del patrón y las condiciones utilizadas."})
            }) With {
                .RelatedKeys = {"calibration", "sequence", "units", "shape"}
            },
            New LegacyHelpTopic("calibration", "Elegir y revisar el patrón", "Análisis molecular", "Distinguir la referencia de la muestra y conservar la procedencia de la calibración.",
                "patrón referencia calibración TBO estándar Dpatron pendiente temperatura", {
                New HelpSection("Datos del patrón", {"Patrón de referencia muestra su nombre, difusión, pendiente, correlación, núcleo, tiempos, temperatura, secuencia y gradiente.", "Lee el registro completo. Un nombre parecido no garantiza que dos entradas representen la misma calibración."}),
                New HelpSection("Compararlo con la muestra", {"1. Contrasta la secuencia y la forma del gradiente.", "2. Revisa los parámetros temporales y el núcleo.", "3. Comprueba las temperaturas y documenta por qué esa referencia es adecuada para el análisis."}),
                New HelpSection("Si cambias un registro", {"Un cambio en el catálogo puede influir en cálculos posteriores. Conserva el valor previo o una copia y registra qué análisis utiliza cada versión."}),
                New HelpSection("Ejemplo Tainhe", {"La comparación documentada empleó TBO, registro 39, como catálogo común para reproducir el software. Ese uso no confirmó su transferencia de calibración a la adquisición de 2026."})
            }) With {
                .RelatedKeys = {"diffusion", "catalog", "sequence", "tainhe"}
            },
            New LegacyHelpTopic("sequence", "Secuencia, gradiente y núcleo", "Análisis molecular", "Reconocer los selectores de la pantalla y contrastarlos con la adquisición.",
                "secuencia pulsos PGSE PGSTE STE BPP DTSE SMSQ senoidal rectangular núcleo gamma γ", {
                New HelpSection("Opciones de la pantalla", {"Los selectores conservan las familias del proyecto: SE / PGSTE, PGSTE–BPP, DTSE y DTSE–BPP. Su presencia no implica que todas las rutas estén implementadas o validadas.", "La forma de gradiente se identifica como Senoidal, Rectangular o SMSQ. Selecciona la opción que corresponda a los datos experimentales."}),
                New HelpSection("Contrastar antes de aplicar", {"1. Revisa la secuencia y la forma del gradiente en los parámetros de la adquisición.", "2. Comprueba el núcleo de la muestra y la constante γ asociada.", "3. Revisa δ, Δ, D1 y el parámetro BPP cuando intervenga en la secuencia utilizada."}),
                New HelpSection("Unidades y catálogos", {"Usa las unidades rotuladas en cada campo. No intercambies directamente un valor bruto de acqus con un campo de pantalla sin comprobar su conversión y su significado.", "El catálogo de núcleos permite consultar el nombre y la constante giromagnética conservados por el proyecto."}),
                New HelpSection("Comportamientos heredados que debes revisar", {"Seleccionar PGSTE–BPP activa Senoidal en el código original. Comprueba después la forma que queda marcada; en la reproducción Tainhe se seleccionó SMSQ después de la secuencia.", "DTSE–BPP conserva la indicación histórica de opción pendiente y su selección vuelve a PGSE. No la interpretes como una ruta de cálculo validada. Contrasta siempre el estado final de los selectores."})
            }) With {
                .RelatedKeys = {"diffusion", "units", "calibration", "nuclei"}
            },
            New LegacyHelpTopic("units", "Unidades y cifras mostradas", "Análisis molecular", "Relacionar las unidades de pantalla con las expresiones y evitar confusiones de escala.",
                "unidades SI Kelvin K Celsius Pa s viscosidad angstrom Å metros D ms segundos precisión decimales", {
                New HelpSection("Unidades visibles", {"Temperatura: K. Viscosidad: Pa·s. Difusión: 10⁻⁹ m²/s en las tablas rotuladas así.", "δ, Δ y τ BPP se indican en ms; D1 se muestra en s. Los radios y dimensiones moleculares se presentan en Å."}),
                New HelpSection("En las fórmulas", {"Las relaciones de difusión y fricción emplean las magnitudes SI indicadas en el visor. Para un cociente como r_d / r, ambos radios deben expresarse en la misma unidad.", "Un Å equivale a 10⁻¹⁰ m. No interpretes el número de una columna de D como si ya estuviera expresado directamente en m²/s."}),
                New HelpSection("Decimales y precisión", {"El idioma determina la presentación de separadores decimales. Comprueba el valor que queda en el campo después de introducirlo.", "Las tablas abreviadas conservan el valor de trabajo. El cálculo histórico también incluye redondeos, entre ellos la presentación de la fricción usada por los modelos; esta ayuda no afirma una precisión física adicional."}),
                New HelpSection("Comprobación rápida", {"Antes de comparar resultados, anota la magnitud, su unidad y su factor de escala. Revisa esa anotación junto a temperatura, disolvente y referencia."})
            }) With {
                .RelatedKeys = {"diffusion", "viscosity", "formula", "glossary"}
            },
            New LegacyHelpTopic("viscosity", "Fluido, temperatura y viscosidad", "Análisis molecular", "Revisar las condiciones compartidas y el radio del disolvente.",
                "fluido disolvente solvente temperatura viscosidad fricción radio rd eta η", {
                New HelpSection("Condiciones compartidas", {"Fluido, temperatura, viscosidad y fricción aparecen en la banda superior del análisis. Se comparten entre Difusión, Forma y tamaño y Wirtz y Chen.", "Al cambiar de apartado, comprueba que sigues revisando la misma resonancia y las mismas condiciones."}),
                New HelpSection("Revisión de la muestra", {"1. Identifica el fluido y revisa la temperatura en K.", "2. Comprueba la viscosidad en Pa·s y la procedencia de su valor o ecuación.", "3. Contrasta la fricción y las dimensiones calculadas con las condiciones utilizadas."}),
                New HelpSection("Radio del disolvente", {"Wirtz y Chen incluye un campo propio para r_d en Å. Ese radio no es el radio molecular corregido que aparece en los resultados.", "El valor 2,5 Å del caso Tainhe documentado es una configuración declarada de comparación; no es una propiedad medida aplicable a cualquier muestra."}),
                New HelpSection("Si cambian mucho los resultados", {"Revisa primero unidades, temperatura, viscosidad y radio del disolvente. Documenta cada cambio para distinguir una modificación de condiciones de una diferencia entre modelos."})
            }) With {
                .RelatedKeys = {"units", "shape", "correction", "catalog"}
            },
            New LegacyHelpTopic("shape", "Forma y tamaño molecular", "Análisis molecular", "Comparar esfera, cilindro y elipsoide manteniendo las condiciones del análisis.",
                "forma tamaño esfera cilindro elipsoide dimensiones radio P Q a b geometría", {
                New HelpSection("Qué presenta cada modelo", {"La pantalla reúne los modelos de esfera, cilindro y elipsoide, sus radios equivalentes y las dimensiones a y b conservadas por el proyecto.", "Los resultados visibles se expresan en Å. Son resultados de cada modelo bajo sus condiciones y parámetros."}),
                New HelpSection("Parámetros de forma", {"P controla la relación del cilindro que el código expresa como a = P × b.", "Q controla la relación del elipsoide expresada como b = Q × a. Revisa su valor y la rama del modelo antes de comparar dimensiones."}),
                New HelpSection("Comparación práctica", {"1. Selecciona la resonancia y anota fluido, temperatura, viscosidad y fricción.", "2. Revisa los parámetros P y Q y las dimensiones de las tres geometrías.", "3. Si aplicas una corrección, compara después la misma geometría en Wirtz y Chen."}),
                New HelpSection("Interpretación", {"La geometría elegida es una hipótesis del modelo. La convergencia o un radio positivo no identifican por sí solos la forma física de la molécula."})
            }) With {
                .RelatedKeys = {"viscosity", "correction", "wirtz", "chen"}
            },
            New LegacyHelpTopic("correction", "Revisar Wirtz y Chen", "Análisis molecular", "Leer los resultados corregidos, las iteraciones y la curva de factores.",
                "Wirtz Chen corrección iteración convergencia geometría radio factor", {
                New HelpSection("Elegir lo que vas a revisar", {"1. Selecciona la resonancia y comprueba las condiciones de la banda superior.", "2. Revisa Radio del disolvente en Å.", "3. Pulsa Esfera, Cilindro o Elipsoide y después Wirtz o Chen."}),
                New HelpSection("Resultados y gráficas", {"La banda del método reúne su parámetro de forma, radio, dimensiones y factor. Las cifras destacadas pertenecen a la geometría y al método seleccionados.", "La gráfica izquierda muestra el radio frente a la iteración. La derecha muestra el factor de corrección frente al radio del disolvente."}),
                New HelpSection("Leer el estado numérico", {"Comprueba el número de iteraciones y el mensaje de convergencia. Distingue una solución que termina correctamente de un cálculo que alcanza un límite o deja campos vacíos.", "Convergió describe el procedimiento numérico; no demuestra por sí solo la adecuación física del modelo."}),
                New HelpSection("Fórmulas y parte inferior", {"Ver ecuación permite consultar la relación correspondiente. Si el contenido es más alto que el panel, utiliza su desplazamiento interior para llegar a las ecuaciones."})
            }) With {
                .RelatedKeys = {"wirtz", "chen", "formula", "troubleshoot"}
            },
            New LegacyHelpTopic("wirtz", "Factor de Wirtz", "Análisis molecular", "Consultar la expresión aplicada y relacionarla con el radio del disolvente.",
                "Wirtz factor c disolvente radio rd ecuación microfricción", {
                New HelpSection("Expresión mostrada", {"c = 6 [3 r_d / (2 r) + 1 / (1 + r_d / r)]^(-1)", "r_d es el radio del disolvente y r el radio utilizado en la relación. El cociente requiere radios en la misma unidad."}),
                New HelpSection("Cómo consultarlo", {"1. Abre Wirtz y Chen y selecciona una geometría.", "2. Elige Wirtz y revisa el radio, las dimensiones y el factor junto a sus gráficas.", "3. Abre Ver ecuación para contrastar la expresión con las condiciones de la pantalla."}),
                New HelpSection("Imagen histórica y ecuación aplicada", {"Una imagen histórica de Wirtz omitía el factor 2 del denominador. El visor conserva la imagen original y presenta por separado la expresión aplicada por el código."}),
                New HelpSection("Compararlo con Chen", {"Mantén la misma señal, geometría, condiciones y radio del disolvente. Registra qué método acompaña a cada resultado, en lugar de combinar cifras de pantallas diferentes."})
            }) With {
                .RelatedKeys = {"correction", "chen", "formula", "units"}
            },
            New LegacyHelpTopic("chen", "Factor de Chen y convergencia", "Análisis molecular", "Entender la expresión aplicada y los estados de la iteración corregida.",
                "Chen convergencia bisección raíz iteraciones oscilación radio factor corrección", {
                New HelpSection("Expresión mostrada", {"c = 6 [1 + 0.695 (r_d / r)^2.234]^(-1)", "La curva de factores y el resultado corregido deben interpretarse con la geometría, los parámetros y el radio del disolvente seleccionados."}),
                New HelpSection("Qué se corrigió en el programa", {"Chen para cilindro y elipsoide resuelve la ecuación implícita con un intervalo de raíz positiva y bisección. Los textos redondeados no se realimentan en esa iteración.", "La corrección elimina la oscilación heredada del cilindro y la falsa terminación del elipsoide que no actualizaba su radio."}),
                New HelpSection("Qué debes revisar", {"Comprueba el estado, las iteraciones y la coherencia entre el radio final y la gráfica. Si falta una entrada válida, el cálculo puede limpiar los resultados y mostrar un fallo.", "Fricción, viscosidad y parámetros de forma deben ser positivos y finitos; el radio del disolvente debe ser finito y no negativo en el solver corregido."}),
                New HelpSection("Alcance de convergió", {"Indica que se ha satisfecho el criterio numérico de esta implementación. No equivale a validar la calibración, el disolvente o la geometría física de una muestra."})
            }) With {
                .RelatedKeys = {"correction", "formula", "tainhe", "troubleshoot"}
            },
            New LegacyHelpTopic("formula", "Consultar y ampliar las fórmulas", "Análisis molecular", "Alternar la ecuación aplicada con su imagen histórica y utilizar el zoom.",
                "fórmula ecuación aplicada imagen original zoom ampliar fricción Stokes Einstein", {
                New HelpSection("Abrir el visor", {"Usa Ver ecuación en el apartado científico. Pulsa Ampliar fórmulas o haz doble clic en una fórmula para abrir el visor.", "El selector Fórmula permite recorrer las expresiones disponibles en ese contexto."}),
                New HelpSection("Las dos vistas", {"Ecuación aplicada muestra el trazado vectorial de las relaciones transcritas desde la implementación: fricción, difusión y factores de Wirtz y Chen.", "Imagen original conserva el recurso histórico. Algunas de esas imágenes contienen erratas que no coincidían con el código; no las utilices como sustituto de la vista aplicada."}),
                New HelpSection("Ajuste y ampliación", {"Ajustar muestra la expresión completa. 100 %, 150 % y 200 % permiten examinarla; desplázate dentro del visor si supera su anchura o altura.", "Ampliar un bitmap histórico no recupera detalle que no exista en la imagen."}),
                New HelpSection("Relaciones comunes", {"f = c(r_d,r) f_s(a,b) π η R_0", "D = k_B T / [c(r_d,r) f_s(a,b) π η R_0]. Comprueba las unidades indicadas en el visor; esta presentación no cambia los cálculos."})
            }) With {
                .RelatedKeys = {"units", "wirtz", "chen", "glossary"}
            },
            New LegacyHelpTopic("tainhe", "Ejemplo documentado: Tainhe de 23 puntos", "Primeros pasos", "Reproducir la configuración registrada y distinguirla de una calibración experimental nueva.",
                "Tainhe ejemplo tutorial 23 puntos 10 32 TBO reproducción comparación", {
                New HelpSection("Serie y señales del caso", {"El caso registrado es 20261009_Tainhe_721-Marlo_DIFF_TBO. La rampa contiene las adquisiciones 10–32, ambas incluidas: 23 puntos.", "Se revisaron dos anclajes de resonancia, aproximadamente 7,540967 y 1,374087 ppm, con los puntos incluidos en la reproducción."}),
                New HelpSection("Configuración declarada", {"Se utilizó el catálogo común TBO, registro 39; núcleo 1H; secuencia STE-BPP y forma de gradiente SMSQ.", "Las condiciones de comparación fueron CHLOROFORM, 293,8487 K, P = Q = 2 y radio del disolvente 2,5 Å. Son las entradas de ese escenario registrado, no valores universales."}),
                New HelpSection("Recorrido de revisión", {"1. Revisa las 23 adquisiciones y el seguimiento de ambas señales.", "2. Comprueba los ajustes y continúa a difusión con el patrón y las condiciones indicados.", "3. Recorre Forma y tamaño y las seis combinaciones de geometría y método de Wirtz y Chen."}),
                New HelpSection("Qué comprobó la comparación", {"Tras la corrección de Chen se registraron 37 iteraciones para el cilindro, con radio visible 9,86 Å, y 38 para el elipsoide, con 9,99 Å.", "La reproducción verifica el flujo y la conservación de resultados del software. No confirma la transferencia de la calibración histórica a esta adquisición ni una identificación química o geométrica independiente."})
            }) With {
                .RelatedKeys = {"ramp", "calibration", "fit", "chen"}
            },
            New LegacyHelpTopic("nuclei", "Núcleos y constante giromagnética", "Catálogos y sesión", "Consultar el núcleo y revisar la constante γ antes de utilizarla en el análisis.",
                "núcleo núcleos gamma γ giromagnética 1H 19F proton fluor constante catálogo", {
                New HelpSection("Abrir el catálogo", {"En Catálogos, selecciona Datos y Núcleos. La tabla muestra los nombres y las constantes conservadas por el proyecto.", "Selecciona una fila para consultar el registro en el panel lateral. El núcleo de la muestra se revisa también en la pantalla Difusión."}),
                New HelpSection("Qué debes contrastar", {"1. Comprueba que el nombre corresponde al núcleo de la adquisición.", "2. Revisa la constante y la convención de unidades del registro y del cálculo en el que vas a emplearla.", "3. Contrasta el núcleo de la muestra con el patrón de referencia antes de calcular."}),
                New HelpSection("Conservar las convenciones históricas", {"El catálogo contiene valores heredados. No asumas que puedes intercambiar constantes de fuentes distintas sin revisar su escala y su convención.", "El cambio de presentación no convierte ni normaliza automáticamente esas constantes."}),
                New HelpSection("Editar un registro", {"Conserva la procedencia y el valor anterior antes de modificar una constante. La edición del catálogo puede influir en cálculos posteriores; no es una corrección visual del informe."})
            }) With {
                .RelatedKeys = {"sequence", "units", "calibration", "catalog"}
            },
            New LegacyHelpTopic("catalog", "Catálogos y gestión de datos", "Catálogos y sesión", "Abrir las seis listas y distinguir el listado del detalle seleccionado.",
                "catálogo base datos SQLite patrones núcleos viscosidades secuencias carpetas gestor", {
                New HelpSection("Navegar por el gestor", {"Abre Catálogos en la barra principal. La navegación lateral separa Datos, Proyectos y Funciones.", "En Datos puedes abrir Experimentos, Patrones, Viscosidades, Núcleos, Mis secuencias y Mis carpetas. Los accesos iniciales llevan a esas mismas listas."}),
                New HelpSection("Tabla y registro seleccionado", {"Selecciona una fila para ver sus campos en el panel de detalle. El contador indica los registros del listado.", "La tabla reparte el ancho disponible entre las columnas; los catálogos extensos conservan desplazamiento interior para acceder al resto."}),
                New HelpSection("Añadir, guardar y eliminar", {"Las acciones de la barra conservan los comandos del registro original. Antes de guardar, comprueba la fila seleccionada, los campos y las unidades.", "Eliminar y modificar un patrón o una secuencia puede afectar a usos posteriores. Conserva una copia y la procedencia de los valores."}),
                New HelpSection("Listas vacías", {"Una lista propia sin registros no significa que se haya perdido el catálogo general. Comprueba el usuario y la categoría antes de añadir datos nuevos."})
            }) With {
                .RelatedKeys = {"projects", "calibration", "workspace", "backup"}
            },
            New LegacyHelpTopic("projects", "Proyectos y experimentos guardados", "Catálogos y sesión", "Localizar registros anteriores y comprobar sus ubicaciones de trabajo.",
                "proyecto experimento guardado historial base datos ruta abrir registros", {
                New HelpSection("Dónde encontrarlos", {"El gestor ofrece Experimentos en Datos y el árbol de proyectos guardados en Proyectos.", "Utiliza los nombres para localizar el registro, pero contrasta también la carpeta y la información del análisis."}),
                New HelpSection("Al retomar un proyecto", {"1. Guarda desde la pantalla de difusión para conservar el análisis completo: puntos, ajustes, condiciones, resultados y gráficas de Wirtz y Chen.", "2. Abre Catálogos, selecciona el proyecto guardado y pulsa Abrir análisis. En el perfil local no se pide usuario ni contraseña.", "3. Comprueba las señales y las exclusiones. La recuperación muestra el estado guardado; un cambio posterior de puntos o condiciones constituye un nuevo cálculo."}),
                New HelpSection("Análisis completo y registros antiguos", {"Los análisis completos guardados con esta versión recuperan las ventanas de ajuste y análisis con la precisión de sus datos originales y sus series de gráficas.", "Los registros antiguos siguen disponibles en el visor. Si no incluyen un análisis completo, no se reconstruyen resultados que nunca se guardaron."}),
                New HelpSection("Rutas y archivos", {"Una ruta registrada no copia por sí sola las adquisiciones a otra unidad u ordenador. Mantén accesibles los archivos Bruker y sus parámetros."}),
                New HelpSection("Funciones del gestor", {"Las entradas de Funciones conservan las rutas históricas del proyecto. Para revisar las correcciones del análisis abierto, utiliza sus apartados Forma y tamaño y Wirtz y Chen."})
            }) With {
                .RelatedKeys = {"catalog", "workspace", "export", "backup"}
            },
            New LegacyHelpTopic("settings", "Configuración, perfil e idioma", "Catálogos y sesión", "Preparar los datos de los informes, las carpetas y la lengua de la aplicación.",
                "configuración perfil informes autor contacto logotipo imagen idioma guardar ajustes", {
                New HelpSection("Perfil e informes", {"La primera página agrupa el nombre del autor, dirección, población, provincia, identificación, teléfono y web.", "Elegir imagen… permite seleccionar el logotipo de los informes. La vista previa conserva las proporciones; revisa el archivo elegido antes de guardar."}),
                New HelpSection("Archivo local y carpetas", {"Archivo de datos local muestra la ubicación de SQLite. Comprobar archivo abre esa copia y consulta el catálogo de idiomas; no es una comprobación completa de integridad ni de calibración.", "Carpetas de trabajo reúne las ubicaciones de este PC y su ficha con identificador, modelo y MAC. Añadir carpeta… guarda la incorporación localmente sin usuario ni contraseña."}),
                New HelpSection("Idioma", {"Selecciona el idioma disponible en su página. Guardar cambios conserva la elección. Para que también se aplique la cultura numérica al cargar las pantallas, vuelve a abrir la aplicación.", "Importar idiomas… corresponde a la ruta heredada de importación de un catálogo propio y necesita el archivo y sus dependencias compatibles; no descarga traducciones automáticamente."}),
                New HelpSection("Guardar o volver", {"Guardar cambios valida y conserva los ajustes correspondientes. Volver no ejecuta ese comando, pero no deshace carpetas que ya se hayan añadido y guardado desde su botón.", "En una sesión de nube, los datos de cuenta y organización se muestran protegidos según el estado de la sesión; no se editan como un perfil local."})
            }) With {
                .RelatedKeys = {"workspace", "session", "export", "backup"}
            },
            New LegacyHelpTopic("session", "Sesión local y conexión a la nube", "Catálogos y sesión", "Distinguir las carpetas del equipo de las cuentas opcionales para otros servicios.",
                "sesión cuenta nube usuario contraseña autenticación TLS SSL conexión local login", {
                New HelpSection("Trabajar en modo local", {"La barra de estado identifica este equipo. El modo local permite abrir el proyecto y sus catálogos sin iniciar una sesión remota.", "La lista de carpetas y la última ruta pertenecen al PC y no dependen de una cuenta o contraseña. Los datos del autor de los informes siguen siendo configurables por separado."}),
                New HelpSection("Conectar con una cuenta", {"Conectar con la nube… abre el acceso al servicio original. Introduce las credenciales en esa ventana; la contraseña de la cuenta no se guarda en el equipo.", "Cierra antes los análisis, la configuración y los gestores abiertos. Conservan tablas y datos vinculados al usuario que los abrió."}),
                New HelpSection("Requisito de la conexión", {"El acceso exige cifrado y verificación del certificado del servidor. Si el servidor no ofrece TLS, el administrador del servicio debe habilitarlo.", "La comprobación registrada el 28 de octubre de 2026 encontró el servidor original disponible sin TLS y no validó un acceso real. Comprueba el estado y el mensaje actuales al intentar conectar."}),
                New HelpSection("Carpetas y cuentas", {"Cambiar una cuenta opcional no cambia las carpetas de este PC. La selección de trabajo local no envía el identificador, la MAC, el modelo ni la ruta a la nube."})
            }) With {
                .RelatedKeys = {"workspace", "settings", "troubleshoot", "backup"}
            },
            New LegacyHelpTopic("export", "Guardar resultados y exportar informes", "Guardar y ayuda", "Distinguir el guardado del análisis, la exportación gráfica y las opciones del informe.",
                "guardar exportar exportación informe PDF Excel gráfica archivo compartir impresión", {
                New HelpSection("Qué describe este informe / What this report describes",
                    {"Elija la resonancia y compruebe los puntos incluidos, las unidades de D, el patrón y la temperatura. Guarde la exportación con un nombre nuevo. Los resultados de forma y tamaño o Wirtz/Chen pertenecen al modelo elegido de esa señal; no son Mw, Mn ni dispersidad de una banda MwOSY.",
                     "Select the resonance and check the included points, D units, reference and temperature. Export under a new name. Shape and size or Wirtz/Chen results belong to the model for that signal; they are not Mw, Mn or dispersity for an MwOSY band.",
                     "Para consultar bandas de una proyección ya ajustada, use la revisión de Prime o ResinAtOnce que contiene la proyección. / For bands of an already fitted projection, use the Prime or ResinAtOnce revision containing that projection."}),
                New HelpSection("Elegir el comando adecuado",
                    {"El MSI estable Original 1.0.7 no incluye el visor local de proyecciones. Si otra versión ofrece MwOSY · informe por componentes…, abre una proyección archivada compatible, no una distribución nueva de la resonancia. / The stable Original 1.0.7 MSI has no local projection viewer. Where provided, MwOSY · component report… opens a compatible saved projection; it does not derive a new distribution for the resonance.",
                     "Guardar utiliza el comando de la pantalla correspondiente para conservar sus datos. Exportar gráfica genera una salida del gráfico; no equivale a guardar todo el análisis.",
                     "Las opciones de informe permiten elegir los contenidos que acompañan al resultado, incluidos los datos de autor y organización."}),
                New HelpSection("Antes de exportar",
                    {"1. Revisa la señal, los puntos incluidos, la referencia y las condiciones.",
                     "2. Comprueba título y campos de identificación del informe, si la ventana los ofrece.",
                     "3. Selecciona las tablas y gráficas pertinentes. Abre el archivo resultante y revisa sus páginas antes de compartirlo."}),
                New HelpSection("Dependencias disponibles",
                    {"Las exportaciones heredadas a Excel necesitan Excel instalado. El proyecto también conserva salidas PDF y su visor; usa las opciones que ofrece la pantalla concreta.",
                     "El PDF se abre inicialmente desde un archivo temporal. Usa Guardar una copia… en el visor para elegir una ubicación definitiva: una exportación posterior puede sustituir el temporal.",
                     "Abrir PDF necesita un lector predeterminado del equipo. La existencia de una opción no supone que todas las combinaciones de informe y secuencia hayan sido verificadas con datos experimentales."}),
                New HelpSection("Trazabilidad", {"Acompaña los resultados con la adquisición, la calibración y los parámetros utilizados. Un informe correcto de formato no sustituye una validación experimental."})
            }) With {
                .RelatedKeys = {"settings", "fit", "calibration", "backup"}
            },
            New LegacyHelpTopic("backup", "Copias de seguridad y procedencia", "Guardar y ayuda", "Qué conservar para recuperar el trabajo y reproducir un análisis.",
                "copia seguridad backup SQLite base datos perfil XML bak original recuperación procedencia", {
                New HelpSection("Qué conviene conservar", {"Conserva las adquisiciones Bruker completas con sus parámetros, el registro del análisis y la información de la calibración.", "La base de uso normal se encuentra en %LOCALAPPDATA%\PelbeTorLegacy\PelbeTor.sqlite. La configuración muestra la ruta que está usando esa sesión."}),
                New HelpSection("Perfil y listas de carpetas", {"El perfil local, la lista de carpetas y el historial de última ruta utilizan archivos XML separados. Sus copias .bak no constituyen una copia integral de la base ni de las adquisiciones.", "No sustituyas una copia de los datos Bruker por el mero registro de sus rutas."}),
                New HelpSection("Antes de restaurar o trasladar", {"Cierra la aplicación y copia su carpeta de datos completa; conserva los archivos Bruker por separado. Antes de reemplazar archivos, guarda también el estado actual y comprueba la copia y las rutas.", "La importación inicial de un Access antiguo conserva el original; una base SQLite existente no se sobrescribe automáticamente."}),
                New HelpSection("Reproducir un resultado", {"Anota la versión del programa, el catálogo, las señales, las exclusiones y los parámetros de forma y disolvente. Distingue esos datos de los valores elegidos únicamente para una comparación de software."})
            }) With {
                .RelatedKeys = {"workspace", "projects", "catalog", "tainhe"}
            },
            New LegacyHelpTopic("troubleshoot", "Resolver incidencias habituales", "Guardar y ayuda", "Comprobaciones concretas para espectros ausentes, resultados vacíos y errores de acceso.",
                "problema error incidencia no aparece vacío blanco converge NaN infinito conexión carpeta informe", {
                New HelpSection("No aparece el espectro o faltan puntos", {"Comprueba la carpeta, la adquisición seleccionada y la presencia de pdata\1\1r, procs y acqus. Revisa las adquisiciones previstas de la rampa y la selección de resonancias.", "Si la vista quedó fuera de la señal tras ampliar, activa el gráfico y pulsa Inicio."}),
                New HelpSection("El ajuste o D no muestran un resultado válido", {"Selecciona la señal correcta y revisa los puntos incluidos. Contrasta pendiente, tiempos, núcleo, secuencia, gradiente y patrón.", "Comprueba las unidades y los parámetros. No uses cero para rellenar un resultado vacío ni alteres los datos originales para que aparezca una cifra."}),
                New HelpSection("Chen no converge o la forma no tiene resultado", {"Revisa fricción, viscosidad, parámetros de forma y radio del disolvente. Lee el mensaje del método y verifica que sus entradas sean finitas y admisibles.", "Anota geometría, método, entradas y mensaje antes de repetir, para identificar qué cambio produce un resultado distinto."}),
                New HelpSection("Ruta, nube o informe no disponibles", {"Para una ruta guardada, comprueba unidad, permisos y conexión a la carpeta compartida. Para nube, revisa el requisito TLS y el estado de la cuenta.", "Para Excel, confirma su instalación; para otros informes, revisa la opción elegida y su archivo de salida. Conserva el mensaje exacto y las condiciones del fallo, sin incluir contraseñas."})
            }) With {
                .RelatedKeys = {"bruker", "fit", "chen", "session", "export"}
            },
            New LegacyHelpTopic("glossary", "Glosario de símbolos y términos", "Guardar y ayuda", "Consultar las abreviaturas que aparecen en las pantallas y fórmulas.",
                "glosario símbolos definición ppm G2 ln I Io D gamma delta eta fricción radio", {
                New HelpSection("Espectro y ajuste", {"ppm: posición en el eje del espectro. G²: cuadrado del gradiente representado en el ajuste. ln(I / I₀): logaritmo del cociente de intensidad mostrado en la atenuación.", "m: pendiente. n: ordenada. |r|: magnitud de la correlación mostrada. Incluir: participación del punto en el ajuste."}),
                New HelpSection("Difusión y condiciones", {"D: coeficiente de difusión, con la escala indicada en la columna. T: temperatura. η: viscosidad. f: fricción.", "δ y Δ identifican parámetros temporales; su unidad aparece en cada campo. D1 se muestra en segundos y γ identifica la constante giromagnética del núcleo."}),
                New HelpSection("Forma y corrección", {"R₀, r y r_d identifican radios en las relaciones del modelo; revisa el contexto y las unidades. a y b son las dimensiones rotuladas en la geometría seleccionada.", "P y Q: parámetros de forma. c: factor de corrección en las relaciones mostradas. f_s(a,b): factor de forma de la expresión de fricción."}),
                New HelpSection("Lectura del resultado", {"Convergió es un estado numérico. Calibración identifica la referencia y sus condiciones; validación experimental necesita evidencia adicional del sistema estudiado.", "Si una abreviatura no coincide entre el archivo de adquisición y la pantalla, consulta su parámetro específico antes de copiar un valor."})
            }) With {
                .RelatedKeys = {"units", "fit", "diffusion", "formula"}
            }
        }
    End Function
End Module
