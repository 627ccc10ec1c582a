' Builds one self-contained HTML help page from the topics returned by
' LegacyHelpContent.BuildTopics and writes it to disk. SaveHtml emits, in order, the head with
' inline styles, a header with a search box, a navigation index grouped by category, one article
' per topic with its sections and related links, a footer with the topic count, and an inline
' script that filters articles by search words. All topic text goes through E before insertion,
' and the whole page is built in memory before the single write at the end.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text

Public Module HelpDocument

    ''' <summary>
    ''' Any related key that names no topic throws before the file is written, so a failed call
    ''' leaves no partially written page.
    ''' </summary>
    Public Sub SaveHtml(path As String)
        Dim topics = LegacyHelpContent.BuildTopics()
        Dim html As New StringBuilder

        ' The utf-8 charset declared here matches the encoding used for the write at the end.
        html.AppendLine("<!doctype html><html lang=""es""><head><meta charset=""utf-8""><meta name=""viewport"" content=""width=device-width,initial-scale=1""><title>Guía de PelbeTor Legacy</title>")
        html.AppendLine("<style>*{box-sizing:border-box}html{scroll-behavior:smooth}body{margin:0;background:#f2f6fa;color:#1c2e41;font:17px/1.65 'Segoe UI',Arial,sans-serif}a{color:#007c89}header,main,footer{max-width:1240px;margin:auto;padding:28px 30px}header{padding-top:42px}header small{color:#007c89;font-weight:700;letter-spacing:.08em}h1{font-size:40px;line-height:1.2;margin:12px 0}h2{font-size:29px;line-height:1.3;margin:8px 0 20px}h3{font-size:21px;margin:27px 0 10px}p{margin:12px 0}header p,.summary{color:#627789}.layout{display:grid;grid-template-columns:280px minmax(0,1fr);gap:24px}nav{align-self:start;position:sticky;top:16px;background:white;border:1px solid #dce5ee;border-radius:14px;padding:18px;max-height:calc(100vh - 32px);overflow:auto}nav a{display:block;padding:7px 10px;text-decoration:none;border-radius:6px;color:#1c2e41}nav a:hover{background:#e4f4f5}nav strong{display:block;margin:20px 8px 5px;color:#007c89;font-size:14px}article{background:white;border:1px solid #dce5ee;border-radius:14px;margin-bottom:22px;padding:28px 32px;scroll-margin-top:18px}article .category{color:#007c89;font-size:13px;font-weight:700;letter-spacing:.06em;text-transform:uppercase}.related{border-top:1px solid #dce5ee;padding-top:15px;margin-top:25px}.related a{display:inline-block;margin:4px 14px 4px 0}input{width:100%;padding:13px;font:inherit;border:1px solid #c4d3df;border-radius:8px}button{font:inherit;border:1px solid #c4d3df;border-radius:6px;padding:7px 12px;background:white;cursor:pointer;color:#1c2e41}.search{display:flex;gap:10px;align-items:center;margin:24px 0 8px}.search input{flex:1}#count{color:#627789}#empty{display:none;background:#fff;padding:24px;border-radius:12px}.top{font-size:14px;float:right}.notice{border-left:4px solid #007c89;padding:8px 18px;background:#e4f4f5;border-radius:4px}.no-script{color:#627789}footer{color:#627789;font-size:14px}@media(max-width:850px){.layout{display:block}nav{position:static;max-height:340px;margin-bottom:22px}header,main,footer{padding:22px 16px}article{padding:22px}h1{font-size:32px}.search{flex-wrap:wrap}}@media print{body{font:11pt/1.5 serif;background:white}nav,.search,#count,.top,.no-script{display:none}.layout{display:block}header,main,footer{max-width:none;padding:0}article{border:0;border-radius:0;break-inside:auto;padding:0 0 22px;margin:0}h2,h3{break-after:avoid}a{color:inherit;text-decoration:none}}</style></head><body>")
        html.AppendLine("<header id=""top""><small>AYUDA LOCAL · PELBETOR LEGACY</small><h1>Guía de trabajo</h1><p>Del espectro al ajuste, la difusión y los modelos moleculares. Esta copia se puede consultar sin conexión.</p><div class=""notice"">La guía explica los controles y comportamientos de esta versión. Conserva tus adquisiciones y la información de calibración junto a los resultados.</div><div class=""search""><input id=""search"" type=""search"" aria-label=""Buscar en toda la guía"" placeholder=""Buscar varias palabras: puntos ajuste, Chen radio, guardar PDF…""><button id=""clear"" type=""button"">Limpiar</button></div><div id=""count"" aria-live=""polite""></div><noscript><p class=""no-script"">El índice y todos los artículos están disponibles; activa JavaScript únicamente si deseas filtrar por palabras.</p></noscript></header><main class=""layout""><nav aria-label=""Índice de la guía"">")
        ' GroupBy orders groups by each category's first appearance and keeps topic order within a
        ' group, so a category that reappears later is merged under its first heading in the
        ' index, while the articles below keep the original topic order.
        For Each group In topics.GroupBy(Function(topic) topic.Category)
            html.Append("<strong>").Append(E(group.Key)).AppendLine("</strong>")
            For Each topic In group
                ' data-topic carries the key so the script can find this link from an article: it
                ' drops the six-character "topic-" prefix from the article id and looks the
                ' remainder up in a map built from these attributes.
                html.Append("<a data-topic=""").Append(E(topic.Key)).Append(""" href=""#topic-").Append(E(topic.Key)).Append(""">").Append(E(topic.Title)).AppendLine("</a>")
            Next
        Next
        ' The script hides this status block and only shows it when no article matches the current
        ' search.
        html.AppendLine("</nav><div><div id=""empty"" role=""status"">No hay resultados. Prueba con menos palabras o pulsa Limpiar.</div>")

        For Each topic In topics
            ' data-keywords is never displayed, but the script appends it to the article's visible
            ' text, so keywords can match a search even when they are absent from the prose.
            html.Append("<article id=""topic-").Append(E(topic.Key)).Append(""" data-keywords=""").Append(E(topic.Keywords)).Append(""">")
            html.Append("<a class=""top"" href=""#top"">Volver al índice ↑</a>")
            html.Append("<div class=""category"">").Append(E(topic.Category)).Append("</div><h2>").Append(E(topic.Title)).Append("</h2><p class=""summary"">").Append(E(topic.Summary)).AppendLine("</p>")
            For Each section In topic.Sections
                html.Append("<h3>").Append(E(section.Heading)).AppendLine("</h3>")
                For Each paragraph In section.Paragraphs
                    html.Append("<p>").Append(E(paragraph)).AppendLine("</p>")
                Next
            Next
            html.Append("<div class=""related""><b>También puede ayudarte</b><br>")
            For Each relatedKey In topic.RelatedKeys
                ' This is a linear search per related link; if two topics share a key, the first
                ' in the array supplies the title.
                Dim related = topics.FirstOrDefault(Function(item) item.Key = relatedKey)
                If related Is Nothing Then Throw New InvalidDataException("Enlace de ayuda sin destino: " & relatedKey)
                html.Append("<a href=""#topic-").Append(E(relatedKey)).Append(""">").Append(E(related.Title)).Append("</a>")
            Next
            html.AppendLine("</div></article>")
        Next

        ' The invariant culture keeps the topic count free of culture-specific number formatting.
        html.AppendLine("</div></main><footer>PelbeTor Legacy · Guía incluida en el proyecto · " & topics.Length.ToString(CultureInfo.InvariantCulture) & " temas. Sin servicios externos, fuentes remotas ni seguimiento. Usa la opción de impresión del navegador para obtener una copia en papel o PDF.</footer>")
        ' The script strips accents by NFD decomposition plus removal of combining marks, then
        ' lowercases in Spanish, so "Difusión" and "difusion" match. The query is split on
        ' whitespace and an article stays visible only if its text contains every word; an empty
        ' query shows all articles. Ctrl or Cmd+F focuses the box, Escape clears it, and following
        ' a link to a hidden article clears the filter first; f runs once at load to fill in the
        ' count.
        html.AppendLine("<script>(function(){'use strict';const q=document.getElementById('search'),a=[...document.querySelectorAll('article')],l=[...document.querySelectorAll('nav a')],c=document.getElementById('count'),z=document.getElementById('empty');const n=s=>s.normalize('NFD').replace(/[\u0300-\u036f]/g,'').toLocaleLowerCase('es');const links=new Map(l.map(e=>[e.dataset.topic,e]));const texts=a.map(e=>n(e.textContent+' '+e.dataset.keywords));function f(){const t=n(q.value).trim().split(/\s+/).filter(Boolean);let count=0;a.forEach((e,i)=>{const show=t.every(w=>texts[i].includes(w));e.hidden=!show;links.get(e.id.slice(6)).hidden=!show;if(show)count++});c.textContent=count+' de '+a.length+' temas';z.style.display=count?'none':'block'}q.addEventListener('input',f);document.getElementById('clear').addEventListener('click',()=>{q.value='';f();q.focus()});document.addEventListener('keydown',e=>{if((e.ctrlKey||e.metaKey)&&e.key.toLowerCase()==='f'){e.preventDefault();q.focus();q.select()}else if(e.key==='Escape'&&q.value){q.value='';f()}});document.addEventListener('click',e=>{const link=e.target.closest('a');if(!link)return;const target=document.getElementById(link.hash.slice(1));if(target&&target.hidden){q.value='';f()}});f()})();</script></body></html>")
        ' GetFullPath resolves a relative path against the current directory; WriteAllText
        ' replaces any existing file, and UTF8Encoding(False) writes no byte order mark.
        File.WriteAllText(IO.Path.GetFullPath(path), html.ToString(), New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' HtmlEncode escapes angle brackets, ampersands and quotes, so one helper serves both element
    ''' text and the double-quoted attribute values built above.
    ''' </summary>
    Private Function E(value As String) As String
        Return WebUtility.HtmlEncode(value)
    End Function
End Module
