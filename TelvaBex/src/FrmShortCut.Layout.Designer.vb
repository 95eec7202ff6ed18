Partial Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SimpleButton66 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton67 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton68 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton69 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton70 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton71 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton72 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton73 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton74 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton75 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton76 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton77 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton78 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton79 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton80 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage5 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton81 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton82 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton83 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton84 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton85 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton86 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton87 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton88 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton89 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton90 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton91 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton92 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton93 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton94 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton95 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton96 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton97 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton98 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton99 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton100 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage6 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton101 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton102 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton103 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton104 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton105 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton106 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton107 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton108 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton109 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton110 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton111 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton112 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton113 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton114 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton115 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton116 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton117 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton118 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton119 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton120 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage7 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton121 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton122 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton123 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton124 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton125 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton126 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton127 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton128 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton129 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton130 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton131 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton132 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton133 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton134 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton135 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton136 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton137 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton138 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton139 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton140 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage8 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton141 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton142 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton143 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton144 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton145 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton146 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton147 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton148 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton149 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton150 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton151 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton152 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton153 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton154 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton155 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton156 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton157 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton158 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton159 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton160 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage9 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton161 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton162 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton163 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton164 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton165 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton166 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton167 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton168 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton169 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton170 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton171 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton172 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton173 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton174 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton175 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton176 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton177 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton178 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton179 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton180 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage10 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton181 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton182 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton183 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton184 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton185 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton186 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton187 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton188 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton189 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton190 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton191 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton192 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton193 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton194 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton195 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton196 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton197 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton198 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton199 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton200 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton210 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton209 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton208 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton207 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton206 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton205 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton204 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton203 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton202 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton201 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton220 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton219 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton218 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton217 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton216 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton215 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton214 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton213 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton212 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton211 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton230 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton229 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton228 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton227 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton226 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton225 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton224 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton223 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton222 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton221 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton240 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton239 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton238 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton237 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton236 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton235 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton234 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton233 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton232 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton231 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton250 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton249 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton248 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton247 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton246 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton245 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton244 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton243 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton242 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton241 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton260 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton259 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton258 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton257 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton256 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton255 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton254 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton253 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton252 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton251 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton270 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton269 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton268 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton267 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton266 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton265 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton264 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton263 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton262 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton261 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton280 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton279 = New DevExpress.XtraEditors.SimpleButton()
        Me.ShortcutClickTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SimpleButton278 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton277 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton276 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton275 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton274 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton273 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton272 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton271 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton290 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton289 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton288 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton287 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton286 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton285 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton284 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton283 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton282 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton281 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton300 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton299 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton298 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton297 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton296 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton295 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton294 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton293 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton292 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton291 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage11 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage12 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage13 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage14 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage15 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage16 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage17 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage18 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage19 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage20 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton301 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton302 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton303 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton304 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton305 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton306 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton307 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton308 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton309 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton310 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton311 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton312 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton313 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton314 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton315 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton316 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton317 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton318 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton319 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton320 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton321 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton322 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton323 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton324 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton325 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton326 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton327 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton328 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton329 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton330 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton331 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton332 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton333 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton334 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton335 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton336 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton337 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton338 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton339 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton340 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton341 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton342 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton343 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton344 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton345 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton346 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton347 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton348 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton349 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton350 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton351 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton352 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton353 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton354 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton355 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton356 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton357 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton358 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton359 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton360 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton361 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton362 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton363 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton364 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton365 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton366 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton367 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton368 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton369 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton370 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton371 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton372 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton373 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton374 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton375 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton376 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton377 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton378 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton379 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton380 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton381 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton382 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton383 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton384 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton385 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton386 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton387 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton388 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton389 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton390 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton391 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton392 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton393 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton394 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton395 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton396 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton397 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton398 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton399 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton400 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton401 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton402 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton403 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton404 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton405 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton406 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton407 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton408 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton409 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton410 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton411 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton412 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton413 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton414 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton415 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton416 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton417 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton418 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton419 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton420 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton421 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton422 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton423 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton424 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton425 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton426 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton427 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton428 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton429 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton430 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton431 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton432 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton433 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton434 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton435 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton436 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton437 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton438 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton439 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton440 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton441 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton442 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton443 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton444 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton445 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton446 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton447 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton448 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton449 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton450 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton451 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton452 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton453 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton454 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton455 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton456 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton457 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton458 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton459 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton460 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton461 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton462 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton463 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton464 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton465 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton466 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton467 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton468 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton469 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton470 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton471 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton472 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton473 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton474 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton475 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton476 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton477 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton478 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton479 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton480 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton481 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton482 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton483 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton484 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton485 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton486 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton487 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton488 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton489 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton490 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton491 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton492 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton493 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton494 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton495 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton496 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton497 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton498 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton499 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton500 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton501 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton502 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton503 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton504 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton505 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton506 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton507 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton508 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton509 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton510 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton511 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton512 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton513 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton514 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton515 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton516 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton517 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton518 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton519 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton520 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton521 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton522 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton523 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton524 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton525 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton526 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton527 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton528 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton529 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton530 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton531 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton532 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton533 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton534 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton535 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton536 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton537 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton538 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton539 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton540 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton541 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton542 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton543 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton544 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton545 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton546 = New DevExpress.XtraEditors.SimpleButton()
        Me.TabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton17 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton18 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton19 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton20 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton13 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton14 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton15 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton16 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton9 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton10 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton5 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton11 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton6 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton12 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton7 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton8 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton4 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton3 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton21 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton22 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton23 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton24 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton25 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton26 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton27 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton28 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton29 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton30 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton31 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton32 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton33 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton34 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton35 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton36 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton37 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton38 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton39 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton40 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton41 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton42 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton43 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton44 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton45 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton46 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton47 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton48 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton49 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton50 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton51 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton52 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton53 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton54 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton55 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton56 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton57 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton58 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton59 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton60 = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.SimpleButton61 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton62 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton63 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton64 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton65 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton547 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton548 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton549 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton550 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton551 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton552 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton553 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton554 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton555 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton556 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton557 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton558 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton559 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton560 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton561 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton562 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton563 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton564 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton565 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton566 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton567 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton568 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton569 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton570 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton576 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton575 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton574 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton573 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton572 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton571 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton582 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton581 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton580 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton579 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton578 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton577 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton588 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton587 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton586 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton585 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton584 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton583 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton594 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton593 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton592 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton591 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton590 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton589 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton600 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton599 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton598 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton597 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton596 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton595 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton606 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton605 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton604 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton603 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton602 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton601 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton612 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton611 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton610 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton609 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton608 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton607 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton618 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton617 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton616 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton615 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton614 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton686 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton685 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton696 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton695 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton694 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton693 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton692 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton691 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton702 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton701 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton700 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton699 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton698 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton697 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton708 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton707 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton706 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton705 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton704 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton703 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton714 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton713 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton712 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton711 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton710 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton709 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton720 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton719 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton718 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton717 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton716 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton715 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton613 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton624 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton623 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton622 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton621 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton620 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton619 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton660 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton659 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton658 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton657 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton656 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton655 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton654 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton653 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton652 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton651 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton650 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton649 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton648 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton647 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton646 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton645 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton644 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton643 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton642 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton641 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton640 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton639 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton638 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton637 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton636 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton635 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton634 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton633 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton632 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton631 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton630 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton629 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton628 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton627 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton626 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton625 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton666 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton665 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton664 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton663 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton662 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton661 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton672 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton671 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton670 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton669 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton668 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton667 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton678 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton677 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton676 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton675 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton674 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton673 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton684 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton683 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton682 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton681 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton680 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton679 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton690 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton689 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton688 = New DevExpress.XtraEditors.SimpleButton()
        Me.SimpleButton687 = New DevExpress.XtraEditors.SimpleButton()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2, Me.XtraTabPage3, Me.XtraTabPage4, Me.XtraTabPage5, Me.XtraTabPage6, Me.XtraTabPage7, Me.XtraTabPage8, Me.XtraTabPage9, Me.XtraTabPage10, Me.XtraTabPage11, Me.XtraTabPage12, Me.XtraTabPage13, Me.XtraTabPage14, Me.XtraTabPage15, Me.XtraTabPage16, Me.XtraTabPage17, Me.XtraTabPage18, Me.XtraTabPage19, Me.XtraTabPage20})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton1)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton2)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton3)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton4)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton5)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton6)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton7)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton8)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton9)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton10)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton11)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton12)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton13)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton14)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton15)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton16)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton17)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton18)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton19)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton20)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton201)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton202)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton203)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton204)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton205)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton206)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton207)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton208)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton209)
        Me.XtraTabPage1.Controls.Add(Me.SimpleButton210)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Text = "الصفحة رقم 1"
        Me.SimpleButton1.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton2.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton3.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton3.Name = "SimpleButton3"
        Me.SimpleButton3.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton4.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton4.Name = "SimpleButton4"
        Me.SimpleButton4.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton5.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton5.Name = "SimpleButton5"
        Me.SimpleButton5.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton6.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton6.Name = "SimpleButton6"
        Me.SimpleButton6.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton7.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton7.Name = "SimpleButton7"
        Me.SimpleButton7.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton8.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton8.Name = "SimpleButton8"
        Me.SimpleButton8.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton9.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton9.Name = "SimpleButton9"
        Me.SimpleButton9.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton10.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton10.Name = "SimpleButton10"
        Me.SimpleButton10.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton11.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton11.Name = "SimpleButton11"
        Me.SimpleButton11.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton12.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton12.Name = "SimpleButton12"
        Me.SimpleButton12.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton13.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton13.Name = "SimpleButton13"
        Me.SimpleButton13.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton14.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton14.Name = "SimpleButton14"
        Me.SimpleButton14.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton15.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton15.Name = "SimpleButton15"
        Me.SimpleButton15.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton16.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton16.Name = "SimpleButton16"
        Me.SimpleButton16.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton17.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton17.Name = "SimpleButton17"
        Me.SimpleButton17.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton18.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton18.Name = "SimpleButton18"
        Me.SimpleButton18.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton19.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton19.Name = "SimpleButton19"
        Me.SimpleButton19.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton20.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton20.Name = "SimpleButton20"
        Me.SimpleButton20.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton201.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton201.Name = "SimpleButton201"
        Me.SimpleButton201.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton202.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton202.Name = "SimpleButton202"
        Me.SimpleButton202.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton203.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton203.Name = "SimpleButton203"
        Me.SimpleButton203.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton204.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton204.Name = "SimpleButton204"
        Me.SimpleButton204.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton205.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton205.Name = "SimpleButton205"
        Me.SimpleButton205.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton206.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton206.Name = "SimpleButton206"
        Me.SimpleButton206.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton207.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton207.Name = "SimpleButton207"
        Me.SimpleButton207.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton208.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton208.Name = "SimpleButton208"
        Me.SimpleButton208.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton209.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton209.Name = "SimpleButton209"
        Me.SimpleButton209.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton210.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton210.Name = "SimpleButton210"
        Me.SimpleButton210.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton21)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton22)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton23)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton24)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton25)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton26)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton27)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton28)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton29)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton30)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton31)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton32)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton33)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton34)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton35)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton36)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton37)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton38)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton39)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton40)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton211)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton212)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton213)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton214)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton215)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton216)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton217)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton218)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton219)
        Me.XtraTabPage2.Controls.Add(Me.SimpleButton220)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Text = "الصفحة رقم 2"
        Me.SimpleButton21.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton21.Name = "SimpleButton21"
        Me.SimpleButton21.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton22.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton22.Name = "SimpleButton22"
        Me.SimpleButton22.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton23.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton23.Name = "SimpleButton23"
        Me.SimpleButton23.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton24.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton24.Name = "SimpleButton24"
        Me.SimpleButton24.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton25.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton25.Name = "SimpleButton25"
        Me.SimpleButton25.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton26.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton26.Name = "SimpleButton26"
        Me.SimpleButton26.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton27.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton27.Name = "SimpleButton27"
        Me.SimpleButton27.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton28.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton28.Name = "SimpleButton28"
        Me.SimpleButton28.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton29.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton29.Name = "SimpleButton29"
        Me.SimpleButton29.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton30.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton30.Name = "SimpleButton30"
        Me.SimpleButton30.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton31.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton31.Name = "SimpleButton31"
        Me.SimpleButton31.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton32.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton32.Name = "SimpleButton32"
        Me.SimpleButton32.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton33.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton33.Name = "SimpleButton33"
        Me.SimpleButton33.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton34.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton34.Name = "SimpleButton34"
        Me.SimpleButton34.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton35.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton35.Name = "SimpleButton35"
        Me.SimpleButton35.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton36.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton36.Name = "SimpleButton36"
        Me.SimpleButton36.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton37.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton37.Name = "SimpleButton37"
        Me.SimpleButton37.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton38.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton38.Name = "SimpleButton38"
        Me.SimpleButton38.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton39.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton39.Name = "SimpleButton39"
        Me.SimpleButton39.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton40.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton40.Name = "SimpleButton40"
        Me.SimpleButton40.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton211.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton211.Name = "SimpleButton211"
        Me.SimpleButton211.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton212.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton212.Name = "SimpleButton212"
        Me.SimpleButton212.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton213.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton213.Name = "SimpleButton213"
        Me.SimpleButton213.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton214.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton214.Name = "SimpleButton214"
        Me.SimpleButton214.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton215.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton215.Name = "SimpleButton215"
        Me.SimpleButton215.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton216.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton216.Name = "SimpleButton216"
        Me.SimpleButton216.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton217.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton217.Name = "SimpleButton217"
        Me.SimpleButton217.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton218.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton218.Name = "SimpleButton218"
        Me.SimpleButton218.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton219.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton219.Name = "SimpleButton219"
        Me.SimpleButton219.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton220.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton220.Name = "SimpleButton220"
        Me.SimpleButton220.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage3
        '
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton41)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton42)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton43)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton44)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton45)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton46)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton47)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton48)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton49)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton50)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton51)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton52)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton53)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton54)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton55)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton56)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton57)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton58)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton59)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton60)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton221)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton222)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton223)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton224)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton225)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton226)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton227)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton228)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton229)
        Me.XtraTabPage3.Controls.Add(Me.SimpleButton230)
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Text = "الصفحة رقم 3"
        Me.SimpleButton41.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton41.Name = "SimpleButton41"
        Me.SimpleButton41.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton42.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton42.Name = "SimpleButton42"
        Me.SimpleButton42.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton43.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton43.Name = "SimpleButton43"
        Me.SimpleButton43.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton44.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton44.Name = "SimpleButton44"
        Me.SimpleButton44.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton45.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton45.Name = "SimpleButton45"
        Me.SimpleButton45.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton46.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton46.Name = "SimpleButton46"
        Me.SimpleButton46.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton47.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton47.Name = "SimpleButton47"
        Me.SimpleButton47.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton48.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton48.Name = "SimpleButton48"
        Me.SimpleButton48.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton49.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton49.Name = "SimpleButton49"
        Me.SimpleButton49.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton50.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton50.Name = "SimpleButton50"
        Me.SimpleButton50.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton51.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton51.Name = "SimpleButton51"
        Me.SimpleButton51.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton52.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton52.Name = "SimpleButton52"
        Me.SimpleButton52.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton53.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton53.Name = "SimpleButton53"
        Me.SimpleButton53.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton54.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton54.Name = "SimpleButton54"
        Me.SimpleButton54.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton55.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton55.Name = "SimpleButton55"
        Me.SimpleButton55.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton56.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton56.Name = "SimpleButton56"
        Me.SimpleButton56.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton57.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton57.Name = "SimpleButton57"
        Me.SimpleButton57.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton58.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton58.Name = "SimpleButton58"
        Me.SimpleButton58.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton59.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton59.Name = "SimpleButton59"
        Me.SimpleButton59.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton60.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton60.Name = "SimpleButton60"
        Me.SimpleButton60.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton221.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton221.Name = "SimpleButton221"
        Me.SimpleButton221.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton222.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton222.Name = "SimpleButton222"
        Me.SimpleButton222.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton223.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton223.Name = "SimpleButton223"
        Me.SimpleButton223.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton224.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton224.Name = "SimpleButton224"
        Me.SimpleButton224.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton225.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton225.Name = "SimpleButton225"
        Me.SimpleButton225.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton226.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton226.Name = "SimpleButton226"
        Me.SimpleButton226.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton227.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton227.Name = "SimpleButton227"
        Me.SimpleButton227.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton228.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton228.Name = "SimpleButton228"
        Me.SimpleButton228.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton229.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton229.Name = "SimpleButton229"
        Me.SimpleButton229.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton230.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton230.Name = "SimpleButton230"
        Me.SimpleButton230.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage4
        '
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton61)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton62)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton63)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton64)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton65)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton66)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton67)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton68)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton69)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton70)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton71)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton72)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton73)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton74)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton75)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton76)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton77)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton78)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton79)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton80)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton231)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton232)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton233)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton234)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton235)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton236)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton237)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton238)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton239)
        Me.XtraTabPage4.Controls.Add(Me.SimpleButton240)
        Me.XtraTabPage4.Name = "XtraTabPage4"
        Me.XtraTabPage4.Text = "الصفحة رقم 4"
        Me.SimpleButton61.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton61.Name = "SimpleButton61"
        Me.SimpleButton61.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton62.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton62.Name = "SimpleButton62"
        Me.SimpleButton62.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton63.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton63.Name = "SimpleButton63"
        Me.SimpleButton63.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton64.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton64.Name = "SimpleButton64"
        Me.SimpleButton64.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton65.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton65.Name = "SimpleButton65"
        Me.SimpleButton65.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton66.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton66.Name = "SimpleButton66"
        Me.SimpleButton66.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton67.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton67.Name = "SimpleButton67"
        Me.SimpleButton67.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton68.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton68.Name = "SimpleButton68"
        Me.SimpleButton68.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton69.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton69.Name = "SimpleButton69"
        Me.SimpleButton69.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton70.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton70.Name = "SimpleButton70"
        Me.SimpleButton70.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton71.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton71.Name = "SimpleButton71"
        Me.SimpleButton71.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton72.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton72.Name = "SimpleButton72"
        Me.SimpleButton72.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton73.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton73.Name = "SimpleButton73"
        Me.SimpleButton73.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton74.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton74.Name = "SimpleButton74"
        Me.SimpleButton74.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton75.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton75.Name = "SimpleButton75"
        Me.SimpleButton75.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton76.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton76.Name = "SimpleButton76"
        Me.SimpleButton76.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton77.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton77.Name = "SimpleButton77"
        Me.SimpleButton77.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton78.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton78.Name = "SimpleButton78"
        Me.SimpleButton78.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton79.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton79.Name = "SimpleButton79"
        Me.SimpleButton79.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton80.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton80.Name = "SimpleButton80"
        Me.SimpleButton80.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton231.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton231.Name = "SimpleButton231"
        Me.SimpleButton231.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton232.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton232.Name = "SimpleButton232"
        Me.SimpleButton232.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton233.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton233.Name = "SimpleButton233"
        Me.SimpleButton233.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton234.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton234.Name = "SimpleButton234"
        Me.SimpleButton234.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton235.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton235.Name = "SimpleButton235"
        Me.SimpleButton235.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton236.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton236.Name = "SimpleButton236"
        Me.SimpleButton236.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton237.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton237.Name = "SimpleButton237"
        Me.SimpleButton237.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton238.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton238.Name = "SimpleButton238"
        Me.SimpleButton238.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton239.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton239.Name = "SimpleButton239"
        Me.SimpleButton239.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton240.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton240.Name = "SimpleButton240"
        Me.SimpleButton240.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage5
        '
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton81)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton82)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton83)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton84)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton85)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton86)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton87)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton88)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton89)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton90)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton91)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton92)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton93)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton94)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton95)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton96)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton97)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton98)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton99)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton100)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton241)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton242)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton243)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton244)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton245)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton246)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton247)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton248)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton249)
        Me.XtraTabPage5.Controls.Add(Me.SimpleButton250)
        Me.XtraTabPage5.Name = "XtraTabPage5"
        Me.XtraTabPage5.Text = "الصفحة رقم 5"
        Me.SimpleButton81.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton81.Name = "SimpleButton81"
        Me.SimpleButton81.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton82.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton82.Name = "SimpleButton82"
        Me.SimpleButton82.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton83.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton83.Name = "SimpleButton83"
        Me.SimpleButton83.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton84.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton84.Name = "SimpleButton84"
        Me.SimpleButton84.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton85.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton85.Name = "SimpleButton85"
        Me.SimpleButton85.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton86.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton86.Name = "SimpleButton86"
        Me.SimpleButton86.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton87.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton87.Name = "SimpleButton87"
        Me.SimpleButton87.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton88.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton88.Name = "SimpleButton88"
        Me.SimpleButton88.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton89.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton89.Name = "SimpleButton89"
        Me.SimpleButton89.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton90.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton90.Name = "SimpleButton90"
        Me.SimpleButton90.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton91.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton91.Name = "SimpleButton91"
        Me.SimpleButton91.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton92.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton92.Name = "SimpleButton92"
        Me.SimpleButton92.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton93.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton93.Name = "SimpleButton93"
        Me.SimpleButton93.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton94.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton94.Name = "SimpleButton94"
        Me.SimpleButton94.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton95.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton95.Name = "SimpleButton95"
        Me.SimpleButton95.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton96.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton96.Name = "SimpleButton96"
        Me.SimpleButton96.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton97.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton97.Name = "SimpleButton97"
        Me.SimpleButton97.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton98.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton98.Name = "SimpleButton98"
        Me.SimpleButton98.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton99.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton99.Name = "SimpleButton99"
        Me.SimpleButton99.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton100.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton100.Name = "SimpleButton100"
        Me.SimpleButton100.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton241.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton241.Name = "SimpleButton241"
        Me.SimpleButton241.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton242.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton242.Name = "SimpleButton242"
        Me.SimpleButton242.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton243.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton243.Name = "SimpleButton243"
        Me.SimpleButton243.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton244.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton244.Name = "SimpleButton244"
        Me.SimpleButton244.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton245.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton245.Name = "SimpleButton245"
        Me.SimpleButton245.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton246.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton246.Name = "SimpleButton246"
        Me.SimpleButton246.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton247.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton247.Name = "SimpleButton247"
        Me.SimpleButton247.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton248.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton248.Name = "SimpleButton248"
        Me.SimpleButton248.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton249.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton249.Name = "SimpleButton249"
        Me.SimpleButton249.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton250.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton250.Name = "SimpleButton250"
        Me.SimpleButton250.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage6
        '
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton101)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton102)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton103)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton104)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton105)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton106)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton107)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton108)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton109)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton110)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton111)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton112)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton113)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton114)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton115)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton116)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton117)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton118)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton119)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton120)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton251)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton252)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton253)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton254)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton255)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton256)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton257)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton258)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton259)
        Me.XtraTabPage6.Controls.Add(Me.SimpleButton260)
        Me.XtraTabPage6.Name = "XtraTabPage6"
        Me.XtraTabPage6.Text = "الصفحة رقم 6"
        Me.SimpleButton101.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton101.Name = "SimpleButton101"
        Me.SimpleButton101.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton102.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton102.Name = "SimpleButton102"
        Me.SimpleButton102.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton103.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton103.Name = "SimpleButton103"
        Me.SimpleButton103.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton104.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton104.Name = "SimpleButton104"
        Me.SimpleButton104.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton105.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton105.Name = "SimpleButton105"
        Me.SimpleButton105.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton106.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton106.Name = "SimpleButton106"
        Me.SimpleButton106.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton107.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton107.Name = "SimpleButton107"
        Me.SimpleButton107.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton108.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton108.Name = "SimpleButton108"
        Me.SimpleButton108.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton109.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton109.Name = "SimpleButton109"
        Me.SimpleButton109.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton110.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton110.Name = "SimpleButton110"
        Me.SimpleButton110.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton111.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton111.Name = "SimpleButton111"
        Me.SimpleButton111.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton112.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton112.Name = "SimpleButton112"
        Me.SimpleButton112.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton113.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton113.Name = "SimpleButton113"
        Me.SimpleButton113.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton114.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton114.Name = "SimpleButton114"
        Me.SimpleButton114.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton115.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton115.Name = "SimpleButton115"
        Me.SimpleButton115.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton116.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton116.Name = "SimpleButton116"
        Me.SimpleButton116.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton117.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton117.Name = "SimpleButton117"
        Me.SimpleButton117.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton118.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton118.Name = "SimpleButton118"
        Me.SimpleButton118.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton119.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton119.Name = "SimpleButton119"
        Me.SimpleButton119.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton120.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton120.Name = "SimpleButton120"
        Me.SimpleButton120.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton251.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton251.Name = "SimpleButton251"
        Me.SimpleButton251.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton252.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton252.Name = "SimpleButton252"
        Me.SimpleButton252.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton253.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton253.Name = "SimpleButton253"
        Me.SimpleButton253.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton254.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton254.Name = "SimpleButton254"
        Me.SimpleButton254.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton255.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton255.Name = "SimpleButton255"
        Me.SimpleButton255.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton256.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton256.Name = "SimpleButton256"
        Me.SimpleButton256.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton257.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton257.Name = "SimpleButton257"
        Me.SimpleButton257.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton258.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton258.Name = "SimpleButton258"
        Me.SimpleButton258.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton259.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton259.Name = "SimpleButton259"
        Me.SimpleButton259.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton260.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton260.Name = "SimpleButton260"
        Me.SimpleButton260.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage7
        '
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton121)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton122)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton123)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton124)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton125)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton126)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton127)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton128)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton129)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton130)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton131)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton132)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton133)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton134)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton135)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton136)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton137)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton138)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton139)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton140)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton261)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton262)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton263)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton264)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton265)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton266)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton267)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton268)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton269)
        Me.XtraTabPage7.Controls.Add(Me.SimpleButton270)
        Me.XtraTabPage7.Name = "XtraTabPage7"
        Me.XtraTabPage7.Text = "الصفحة رقم 7"
        Me.SimpleButton121.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton121.Name = "SimpleButton121"
        Me.SimpleButton121.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton122.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton122.Name = "SimpleButton122"
        Me.SimpleButton122.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton123.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton123.Name = "SimpleButton123"
        Me.SimpleButton123.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton124.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton124.Name = "SimpleButton124"
        Me.SimpleButton124.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton125.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton125.Name = "SimpleButton125"
        Me.SimpleButton125.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton126.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton126.Name = "SimpleButton126"
        Me.SimpleButton126.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton127.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton127.Name = "SimpleButton127"
        Me.SimpleButton127.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton128.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton128.Name = "SimpleButton128"
        Me.SimpleButton128.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton129.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton129.Name = "SimpleButton129"
        Me.SimpleButton129.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton130.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton130.Name = "SimpleButton130"
        Me.SimpleButton130.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton131.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton131.Name = "SimpleButton131"
        Me.SimpleButton131.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton132.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton132.Name = "SimpleButton132"
        Me.SimpleButton132.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton133.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton133.Name = "SimpleButton133"
        Me.SimpleButton133.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton134.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton134.Name = "SimpleButton134"
        Me.SimpleButton134.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton135.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton135.Name = "SimpleButton135"
        Me.SimpleButton135.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton136.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton136.Name = "SimpleButton136"
        Me.SimpleButton136.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton137.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton137.Name = "SimpleButton137"
        Me.SimpleButton137.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton138.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton138.Name = "SimpleButton138"
        Me.SimpleButton138.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton139.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton139.Name = "SimpleButton139"
        Me.SimpleButton139.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton140.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton140.Name = "SimpleButton140"
        Me.SimpleButton140.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton261.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton261.Name = "SimpleButton261"
        Me.SimpleButton261.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton262.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton262.Name = "SimpleButton262"
        Me.SimpleButton262.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton263.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton263.Name = "SimpleButton263"
        Me.SimpleButton263.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton264.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton264.Name = "SimpleButton264"
        Me.SimpleButton264.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton265.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton265.Name = "SimpleButton265"
        Me.SimpleButton265.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton266.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton266.Name = "SimpleButton266"
        Me.SimpleButton266.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton267.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton267.Name = "SimpleButton267"
        Me.SimpleButton267.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton268.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton268.Name = "SimpleButton268"
        Me.SimpleButton268.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton269.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton269.Name = "SimpleButton269"
        Me.SimpleButton269.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton270.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton270.Name = "SimpleButton270"
        Me.SimpleButton270.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage8
        '
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton141)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton142)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton143)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton144)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton145)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton146)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton147)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton148)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton149)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton150)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton151)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton152)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton153)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton154)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton155)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton156)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton157)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton158)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton159)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton160)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton271)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton272)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton273)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton274)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton275)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton276)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton277)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton278)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton279)
        Me.XtraTabPage8.Controls.Add(Me.SimpleButton280)
        Me.XtraTabPage8.Name = "XtraTabPage8"
        Me.XtraTabPage8.Text = "الصفحة رقم 8"
        Me.SimpleButton141.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton141.Name = "SimpleButton141"
        Me.SimpleButton141.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton142.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton142.Name = "SimpleButton142"
        Me.SimpleButton142.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton143.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton143.Name = "SimpleButton143"
        Me.SimpleButton143.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton144.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton144.Name = "SimpleButton144"
        Me.SimpleButton144.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton145.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton145.Name = "SimpleButton145"
        Me.SimpleButton145.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton146.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton146.Name = "SimpleButton146"
        Me.SimpleButton146.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton147.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton147.Name = "SimpleButton147"
        Me.SimpleButton147.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton148.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton148.Name = "SimpleButton148"
        Me.SimpleButton148.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton149.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton149.Name = "SimpleButton149"
        Me.SimpleButton149.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton150.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton150.Name = "SimpleButton150"
        Me.SimpleButton150.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton151.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton151.Name = "SimpleButton151"
        Me.SimpleButton151.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton152.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton152.Name = "SimpleButton152"
        Me.SimpleButton152.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton153.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton153.Name = "SimpleButton153"
        Me.SimpleButton153.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton154.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton154.Name = "SimpleButton154"
        Me.SimpleButton154.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton155.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton155.Name = "SimpleButton155"
        Me.SimpleButton155.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton156.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton156.Name = "SimpleButton156"
        Me.SimpleButton156.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton157.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton157.Name = "SimpleButton157"
        Me.SimpleButton157.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton158.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton158.Name = "SimpleButton158"
        Me.SimpleButton158.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton159.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton159.Name = "SimpleButton159"
        Me.SimpleButton159.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton160.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton160.Name = "SimpleButton160"
        Me.SimpleButton160.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton271.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton271.Name = "SimpleButton271"
        Me.SimpleButton271.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton272.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton272.Name = "SimpleButton272"
        Me.SimpleButton272.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton273.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton273.Name = "SimpleButton273"
        Me.SimpleButton273.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton274.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton274.Name = "SimpleButton274"
        Me.SimpleButton274.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton275.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton275.Name = "SimpleButton275"
        Me.SimpleButton275.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton276.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton276.Name = "SimpleButton276"
        Me.SimpleButton276.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton277.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton277.Name = "SimpleButton277"
        Me.SimpleButton277.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton278.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton278.Name = "SimpleButton278"
        Me.SimpleButton278.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton279.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton279.Name = "SimpleButton279"
        Me.SimpleButton279.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton280.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton280.Name = "SimpleButton280"
        Me.SimpleButton280.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage9
        '
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton161)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton162)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton163)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton164)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton165)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton166)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton167)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton168)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton169)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton170)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton171)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton172)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton173)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton174)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton175)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton176)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton177)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton178)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton179)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton180)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton281)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton282)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton283)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton284)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton285)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton286)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton287)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton288)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton289)
        Me.XtraTabPage9.Controls.Add(Me.SimpleButton290)
        Me.XtraTabPage9.Name = "XtraTabPage9"
        Me.XtraTabPage9.Text = "الصفحة رقم 9"
        Me.SimpleButton161.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton161.Name = "SimpleButton161"
        Me.SimpleButton161.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton162.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton162.Name = "SimpleButton162"
        Me.SimpleButton162.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton163.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton163.Name = "SimpleButton163"
        Me.SimpleButton163.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton164.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton164.Name = "SimpleButton164"
        Me.SimpleButton164.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton165.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton165.Name = "SimpleButton165"
        Me.SimpleButton165.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton166.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton166.Name = "SimpleButton166"
        Me.SimpleButton166.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton167.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton167.Name = "SimpleButton167"
        Me.SimpleButton167.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton168.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton168.Name = "SimpleButton168"
        Me.SimpleButton168.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton169.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton169.Name = "SimpleButton169"
        Me.SimpleButton169.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton170.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton170.Name = "SimpleButton170"
        Me.SimpleButton170.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton171.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton171.Name = "SimpleButton171"
        Me.SimpleButton171.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton172.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton172.Name = "SimpleButton172"
        Me.SimpleButton172.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton173.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton173.Name = "SimpleButton173"
        Me.SimpleButton173.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton174.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton174.Name = "SimpleButton174"
        Me.SimpleButton174.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton175.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton175.Name = "SimpleButton175"
        Me.SimpleButton175.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton176.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton176.Name = "SimpleButton176"
        Me.SimpleButton176.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton177.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton177.Name = "SimpleButton177"
        Me.SimpleButton177.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton178.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton178.Name = "SimpleButton178"
        Me.SimpleButton178.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton179.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton179.Name = "SimpleButton179"
        Me.SimpleButton179.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton180.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton180.Name = "SimpleButton180"
        Me.SimpleButton180.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton281.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton281.Name = "SimpleButton281"
        Me.SimpleButton281.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton282.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton282.Name = "SimpleButton282"
        Me.SimpleButton282.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton283.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton283.Name = "SimpleButton283"
        Me.SimpleButton283.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton284.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton284.Name = "SimpleButton284"
        Me.SimpleButton284.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton285.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton285.Name = "SimpleButton285"
        Me.SimpleButton285.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton286.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton286.Name = "SimpleButton286"
        Me.SimpleButton286.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton287.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton287.Name = "SimpleButton287"
        Me.SimpleButton287.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton288.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton288.Name = "SimpleButton288"
        Me.SimpleButton288.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton289.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton289.Name = "SimpleButton289"
        Me.SimpleButton289.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton290.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton290.Name = "SimpleButton290"
        Me.SimpleButton290.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage10
        '
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton181)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton182)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton183)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton184)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton185)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton186)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton187)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton188)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton189)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton190)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton191)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton192)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton193)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton194)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton195)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton196)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton197)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton198)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton199)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton200)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton291)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton292)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton293)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton294)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton295)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton296)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton297)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton298)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton299)
        Me.XtraTabPage10.Controls.Add(Me.SimpleButton300)
        Me.XtraTabPage10.Name = "XtraTabPage10"
        Me.XtraTabPage10.Text = "الصفحة رقم 10"
        Me.SimpleButton181.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton181.Name = "SimpleButton181"
        Me.SimpleButton181.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton182.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton182.Name = "SimpleButton182"
        Me.SimpleButton182.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton183.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton183.Name = "SimpleButton183"
        Me.SimpleButton183.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton184.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton184.Name = "SimpleButton184"
        Me.SimpleButton184.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton185.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton185.Name = "SimpleButton185"
        Me.SimpleButton185.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton186.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton186.Name = "SimpleButton186"
        Me.SimpleButton186.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton187.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton187.Name = "SimpleButton187"
        Me.SimpleButton187.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton188.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton188.Name = "SimpleButton188"
        Me.SimpleButton188.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton189.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton189.Name = "SimpleButton189"
        Me.SimpleButton189.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton190.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton190.Name = "SimpleButton190"
        Me.SimpleButton190.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton191.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton191.Name = "SimpleButton191"
        Me.SimpleButton191.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton192.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton192.Name = "SimpleButton192"
        Me.SimpleButton192.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton193.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton193.Name = "SimpleButton193"
        Me.SimpleButton193.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton194.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton194.Name = "SimpleButton194"
        Me.SimpleButton194.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton195.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton195.Name = "SimpleButton195"
        Me.SimpleButton195.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton196.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton196.Name = "SimpleButton196"
        Me.SimpleButton196.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton197.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton197.Name = "SimpleButton197"
        Me.SimpleButton197.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton198.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton198.Name = "SimpleButton198"
        Me.SimpleButton198.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton199.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton199.Name = "SimpleButton199"
        Me.SimpleButton199.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton200.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton200.Name = "SimpleButton200"
        Me.SimpleButton200.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton291.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton291.Name = "SimpleButton291"
        Me.SimpleButton291.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton292.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton292.Name = "SimpleButton292"
        Me.SimpleButton292.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton293.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton293.Name = "SimpleButton293"
        Me.SimpleButton293.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton294.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton294.Name = "SimpleButton294"
        Me.SimpleButton294.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton295.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton295.Name = "SimpleButton295"
        Me.SimpleButton295.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton296.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton296.Name = "SimpleButton296"
        Me.SimpleButton296.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton297.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton297.Name = "SimpleButton297"
        Me.SimpleButton297.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton298.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton298.Name = "SimpleButton298"
        Me.SimpleButton298.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton299.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton299.Name = "SimpleButton299"
        Me.SimpleButton299.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton300.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton300.Name = "SimpleButton300"
        Me.SimpleButton300.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage11
        '
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton301)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton302)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton303)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton304)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton305)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton306)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton307)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton308)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton309)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton310)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton311)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton312)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton313)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton314)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton315)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton316)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton317)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton318)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton319)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton320)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton321)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton322)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton323)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton324)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton325)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton326)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton327)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton328)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton329)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton330)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton331)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton332)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton333)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton334)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton335)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton336)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton337)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton338)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton339)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton340)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton341)
        Me.XtraTabPage11.Controls.Add(Me.SimpleButton342)
        Me.XtraTabPage11.Name = "XtraTabPage11"
        Me.XtraTabPage11.Text = "الصفحة رقم 11"
        Me.SimpleButton301.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton301.Name = "SimpleButton301"
        Me.SimpleButton301.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton302.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton302.Name = "SimpleButton302"
        Me.SimpleButton302.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton303.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton303.Name = "SimpleButton303"
        Me.SimpleButton303.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton304.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton304.Name = "SimpleButton304"
        Me.SimpleButton304.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton305.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton305.Name = "SimpleButton305"
        Me.SimpleButton305.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton306.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton306.Name = "SimpleButton306"
        Me.SimpleButton306.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton307.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton307.Name = "SimpleButton307"
        Me.SimpleButton307.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton308.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton308.Name = "SimpleButton308"
        Me.SimpleButton308.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton309.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton309.Name = "SimpleButton309"
        Me.SimpleButton309.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton310.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton310.Name = "SimpleButton310"
        Me.SimpleButton310.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton311.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton311.Name = "SimpleButton311"
        Me.SimpleButton311.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton312.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton312.Name = "SimpleButton312"
        Me.SimpleButton312.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton313.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton313.Name = "SimpleButton313"
        Me.SimpleButton313.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton314.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton314.Name = "SimpleButton314"
        Me.SimpleButton314.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton315.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton315.Name = "SimpleButton315"
        Me.SimpleButton315.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton316.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton316.Name = "SimpleButton316"
        Me.SimpleButton316.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton317.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton317.Name = "SimpleButton317"
        Me.SimpleButton317.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton318.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton318.Name = "SimpleButton318"
        Me.SimpleButton318.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton319.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton319.Name = "SimpleButton319"
        Me.SimpleButton319.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton320.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton320.Name = "SimpleButton320"
        Me.SimpleButton320.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton321.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton321.Name = "SimpleButton321"
        Me.SimpleButton321.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton322.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton322.Name = "SimpleButton322"
        Me.SimpleButton322.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton323.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton323.Name = "SimpleButton323"
        Me.SimpleButton323.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton324.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton324.Name = "SimpleButton324"
        Me.SimpleButton324.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton325.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton325.Name = "SimpleButton325"
        Me.SimpleButton325.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton326.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton326.Name = "SimpleButton326"
        Me.SimpleButton326.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton327.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton327.Name = "SimpleButton327"
        Me.SimpleButton327.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton328.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton328.Name = "SimpleButton328"
        Me.SimpleButton328.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton329.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton329.Name = "SimpleButton329"
        Me.SimpleButton329.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton330.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton330.Name = "SimpleButton330"
        Me.SimpleButton330.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton331.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton331.Name = "SimpleButton331"
        Me.SimpleButton331.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton332.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton332.Name = "SimpleButton332"
        Me.SimpleButton332.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton333.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton333.Name = "SimpleButton333"
        Me.SimpleButton333.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton334.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton334.Name = "SimpleButton334"
        Me.SimpleButton334.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton335.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton335.Name = "SimpleButton335"
        Me.SimpleButton335.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton336.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton336.Name = "SimpleButton336"
        Me.SimpleButton336.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton337.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton337.Name = "SimpleButton337"
        Me.SimpleButton337.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton338.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton338.Name = "SimpleButton338"
        Me.SimpleButton338.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton339.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton339.Name = "SimpleButton339"
        Me.SimpleButton339.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton340.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton340.Name = "SimpleButton340"
        Me.SimpleButton340.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton341.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton341.Name = "SimpleButton341"
        Me.SimpleButton341.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton342.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton342.Name = "SimpleButton342"
        Me.SimpleButton342.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage12
        '
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton343)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton344)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton345)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton346)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton347)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton348)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton349)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton350)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton351)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton352)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton353)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton354)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton355)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton356)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton357)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton358)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton359)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton360)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton361)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton362)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton363)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton364)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton365)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton366)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton367)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton368)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton369)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton370)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton371)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton372)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton373)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton374)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton375)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton376)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton377)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton378)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton379)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton380)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton381)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton382)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton383)
        Me.XtraTabPage12.Controls.Add(Me.SimpleButton384)
        Me.XtraTabPage12.Name = "XtraTabPage12"
        Me.XtraTabPage12.Text = "الصفحة رقم 12"
        Me.SimpleButton343.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton343.Name = "SimpleButton343"
        Me.SimpleButton343.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton344.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton344.Name = "SimpleButton344"
        Me.SimpleButton344.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton345.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton345.Name = "SimpleButton345"
        Me.SimpleButton345.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton346.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton346.Name = "SimpleButton346"
        Me.SimpleButton346.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton347.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton347.Name = "SimpleButton347"
        Me.SimpleButton347.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton348.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton348.Name = "SimpleButton348"
        Me.SimpleButton348.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton349.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton349.Name = "SimpleButton349"
        Me.SimpleButton349.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton350.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton350.Name = "SimpleButton350"
        Me.SimpleButton350.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton351.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton351.Name = "SimpleButton351"
        Me.SimpleButton351.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton352.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton352.Name = "SimpleButton352"
        Me.SimpleButton352.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton353.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton353.Name = "SimpleButton353"
        Me.SimpleButton353.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton354.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton354.Name = "SimpleButton354"
        Me.SimpleButton354.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton355.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton355.Name = "SimpleButton355"
        Me.SimpleButton355.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton356.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton356.Name = "SimpleButton356"
        Me.SimpleButton356.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton357.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton357.Name = "SimpleButton357"
        Me.SimpleButton357.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton358.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton358.Name = "SimpleButton358"
        Me.SimpleButton358.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton359.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton359.Name = "SimpleButton359"
        Me.SimpleButton359.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton360.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton360.Name = "SimpleButton360"
        Me.SimpleButton360.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton361.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton361.Name = "SimpleButton361"
        Me.SimpleButton361.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton362.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton362.Name = "SimpleButton362"
        Me.SimpleButton362.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton363.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton363.Name = "SimpleButton363"
        Me.SimpleButton363.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton364.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton364.Name = "SimpleButton364"
        Me.SimpleButton364.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton365.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton365.Name = "SimpleButton365"
        Me.SimpleButton365.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton366.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton366.Name = "SimpleButton366"
        Me.SimpleButton366.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton367.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton367.Name = "SimpleButton367"
        Me.SimpleButton367.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton368.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton368.Name = "SimpleButton368"
        Me.SimpleButton368.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton369.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton369.Name = "SimpleButton369"
        Me.SimpleButton369.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton370.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton370.Name = "SimpleButton370"
        Me.SimpleButton370.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton371.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton371.Name = "SimpleButton371"
        Me.SimpleButton371.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton372.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton372.Name = "SimpleButton372"
        Me.SimpleButton372.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton373.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton373.Name = "SimpleButton373"
        Me.SimpleButton373.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton374.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton374.Name = "SimpleButton374"
        Me.SimpleButton374.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton375.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton375.Name = "SimpleButton375"
        Me.SimpleButton375.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton376.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton376.Name = "SimpleButton376"
        Me.SimpleButton376.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton377.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton377.Name = "SimpleButton377"
        Me.SimpleButton377.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton378.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton378.Name = "SimpleButton378"
        Me.SimpleButton378.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton379.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton379.Name = "SimpleButton379"
        Me.SimpleButton379.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton380.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton380.Name = "SimpleButton380"
        Me.SimpleButton380.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton381.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton381.Name = "SimpleButton381"
        Me.SimpleButton381.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton382.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton382.Name = "SimpleButton382"
        Me.SimpleButton382.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton383.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton383.Name = "SimpleButton383"
        Me.SimpleButton383.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton384.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton384.Name = "SimpleButton384"
        Me.SimpleButton384.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage13
        '
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton385)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton386)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton387)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton388)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton389)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton390)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton391)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton392)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton393)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton394)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton395)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton396)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton397)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton398)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton399)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton400)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton401)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton402)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton403)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton404)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton405)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton406)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton407)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton408)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton409)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton410)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton411)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton412)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton413)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton414)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton415)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton416)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton417)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton418)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton419)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton420)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton421)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton422)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton423)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton424)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton425)
        Me.XtraTabPage13.Controls.Add(Me.SimpleButton426)
        Me.XtraTabPage13.Name = "XtraTabPage13"
        Me.XtraTabPage13.Text = "الصفحة رقم 13"
        Me.SimpleButton385.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton385.Name = "SimpleButton385"
        Me.SimpleButton385.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton386.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton386.Name = "SimpleButton386"
        Me.SimpleButton386.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton387.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton387.Name = "SimpleButton387"
        Me.SimpleButton387.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton388.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton388.Name = "SimpleButton388"
        Me.SimpleButton388.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton389.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton389.Name = "SimpleButton389"
        Me.SimpleButton389.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton390.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton390.Name = "SimpleButton390"
        Me.SimpleButton390.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton391.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton391.Name = "SimpleButton391"
        Me.SimpleButton391.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton392.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton392.Name = "SimpleButton392"
        Me.SimpleButton392.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton393.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton393.Name = "SimpleButton393"
        Me.SimpleButton393.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton394.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton394.Name = "SimpleButton394"
        Me.SimpleButton394.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton395.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton395.Name = "SimpleButton395"
        Me.SimpleButton395.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton396.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton396.Name = "SimpleButton396"
        Me.SimpleButton396.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton397.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton397.Name = "SimpleButton397"
        Me.SimpleButton397.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton398.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton398.Name = "SimpleButton398"
        Me.SimpleButton398.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton399.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton399.Name = "SimpleButton399"
        Me.SimpleButton399.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton400.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton400.Name = "SimpleButton400"
        Me.SimpleButton400.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton401.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton401.Name = "SimpleButton401"
        Me.SimpleButton401.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton402.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton402.Name = "SimpleButton402"
        Me.SimpleButton402.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton403.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton403.Name = "SimpleButton403"
        Me.SimpleButton403.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton404.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton404.Name = "SimpleButton404"
        Me.SimpleButton404.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton405.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton405.Name = "SimpleButton405"
        Me.SimpleButton405.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton406.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton406.Name = "SimpleButton406"
        Me.SimpleButton406.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton407.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton407.Name = "SimpleButton407"
        Me.SimpleButton407.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton408.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton408.Name = "SimpleButton408"
        Me.SimpleButton408.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton409.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton409.Name = "SimpleButton409"
        Me.SimpleButton409.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton410.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton410.Name = "SimpleButton410"
        Me.SimpleButton410.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton411.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton411.Name = "SimpleButton411"
        Me.SimpleButton411.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton412.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton412.Name = "SimpleButton412"
        Me.SimpleButton412.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton413.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton413.Name = "SimpleButton413"
        Me.SimpleButton413.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton414.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton414.Name = "SimpleButton414"
        Me.SimpleButton414.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton415.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton415.Name = "SimpleButton415"
        Me.SimpleButton415.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton416.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton416.Name = "SimpleButton416"
        Me.SimpleButton416.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton417.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton417.Name = "SimpleButton417"
        Me.SimpleButton417.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton418.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton418.Name = "SimpleButton418"
        Me.SimpleButton418.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton419.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton419.Name = "SimpleButton419"
        Me.SimpleButton419.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton420.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton420.Name = "SimpleButton420"
        Me.SimpleButton420.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton421.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton421.Name = "SimpleButton421"
        Me.SimpleButton421.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton422.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton422.Name = "SimpleButton422"
        Me.SimpleButton422.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton423.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton423.Name = "SimpleButton423"
        Me.SimpleButton423.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton424.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton424.Name = "SimpleButton424"
        Me.SimpleButton424.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton425.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton425.Name = "SimpleButton425"
        Me.SimpleButton425.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton426.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton426.Name = "SimpleButton426"
        Me.SimpleButton426.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage14
        '
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton427)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton428)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton429)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton430)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton431)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton432)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton433)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton434)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton435)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton436)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton437)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton438)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton439)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton440)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton441)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton442)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton443)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton444)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton445)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton446)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton447)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton448)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton449)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton450)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton451)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton452)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton453)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton454)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton455)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton456)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton457)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton458)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton459)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton460)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton461)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton462)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton463)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton464)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton465)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton466)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton467)
        Me.XtraTabPage14.Controls.Add(Me.SimpleButton468)
        Me.XtraTabPage14.Name = "XtraTabPage14"
        Me.XtraTabPage14.Text = "الصفحة رقم 14"
        Me.SimpleButton427.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton427.Name = "SimpleButton427"
        Me.SimpleButton427.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton428.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton428.Name = "SimpleButton428"
        Me.SimpleButton428.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton429.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton429.Name = "SimpleButton429"
        Me.SimpleButton429.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton430.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton430.Name = "SimpleButton430"
        Me.SimpleButton430.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton431.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton431.Name = "SimpleButton431"
        Me.SimpleButton431.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton432.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton432.Name = "SimpleButton432"
        Me.SimpleButton432.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton433.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton433.Name = "SimpleButton433"
        Me.SimpleButton433.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton434.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton434.Name = "SimpleButton434"
        Me.SimpleButton434.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton435.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton435.Name = "SimpleButton435"
        Me.SimpleButton435.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton436.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton436.Name = "SimpleButton436"
        Me.SimpleButton436.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton437.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton437.Name = "SimpleButton437"
        Me.SimpleButton437.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton438.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton438.Name = "SimpleButton438"
        Me.SimpleButton438.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton439.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton439.Name = "SimpleButton439"
        Me.SimpleButton439.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton440.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton440.Name = "SimpleButton440"
        Me.SimpleButton440.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton441.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton441.Name = "SimpleButton441"
        Me.SimpleButton441.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton442.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton442.Name = "SimpleButton442"
        Me.SimpleButton442.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton443.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton443.Name = "SimpleButton443"
        Me.SimpleButton443.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton444.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton444.Name = "SimpleButton444"
        Me.SimpleButton444.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton445.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton445.Name = "SimpleButton445"
        Me.SimpleButton445.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton446.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton446.Name = "SimpleButton446"
        Me.SimpleButton446.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton447.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton447.Name = "SimpleButton447"
        Me.SimpleButton447.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton448.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton448.Name = "SimpleButton448"
        Me.SimpleButton448.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton449.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton449.Name = "SimpleButton449"
        Me.SimpleButton449.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton450.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton450.Name = "SimpleButton450"
        Me.SimpleButton450.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton451.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton451.Name = "SimpleButton451"
        Me.SimpleButton451.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton452.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton452.Name = "SimpleButton452"
        Me.SimpleButton452.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton453.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton453.Name = "SimpleButton453"
        Me.SimpleButton453.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton454.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton454.Name = "SimpleButton454"
        Me.SimpleButton454.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton455.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton455.Name = "SimpleButton455"
        Me.SimpleButton455.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton456.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton456.Name = "SimpleButton456"
        Me.SimpleButton456.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton457.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton457.Name = "SimpleButton457"
        Me.SimpleButton457.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton458.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton458.Name = "SimpleButton458"
        Me.SimpleButton458.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton459.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton459.Name = "SimpleButton459"
        Me.SimpleButton459.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton460.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton460.Name = "SimpleButton460"
        Me.SimpleButton460.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton461.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton461.Name = "SimpleButton461"
        Me.SimpleButton461.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton462.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton462.Name = "SimpleButton462"
        Me.SimpleButton462.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton463.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton463.Name = "SimpleButton463"
        Me.SimpleButton463.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton464.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton464.Name = "SimpleButton464"
        Me.SimpleButton464.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton465.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton465.Name = "SimpleButton465"
        Me.SimpleButton465.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton466.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton466.Name = "SimpleButton466"
        Me.SimpleButton466.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton467.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton467.Name = "SimpleButton467"
        Me.SimpleButton467.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton468.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton468.Name = "SimpleButton468"
        Me.SimpleButton468.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage15
        '
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton469)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton470)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton471)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton472)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton473)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton474)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton475)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton476)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton477)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton478)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton479)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton480)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton481)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton482)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton483)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton484)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton485)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton486)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton487)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton488)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton489)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton490)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton491)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton492)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton493)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton494)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton495)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton496)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton497)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton498)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton499)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton500)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton501)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton502)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton503)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton504)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton505)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton506)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton507)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton508)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton509)
        Me.XtraTabPage15.Controls.Add(Me.SimpleButton510)
        Me.XtraTabPage15.Name = "XtraTabPage15"
        Me.XtraTabPage15.Text = "الصفحة رقم 15"
        Me.SimpleButton469.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton469.Name = "SimpleButton469"
        Me.SimpleButton469.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton470.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton470.Name = "SimpleButton470"
        Me.SimpleButton470.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton471.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton471.Name = "SimpleButton471"
        Me.SimpleButton471.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton472.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton472.Name = "SimpleButton472"
        Me.SimpleButton472.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton473.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton473.Name = "SimpleButton473"
        Me.SimpleButton473.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton474.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton474.Name = "SimpleButton474"
        Me.SimpleButton474.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton475.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton475.Name = "SimpleButton475"
        Me.SimpleButton475.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton476.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton476.Name = "SimpleButton476"
        Me.SimpleButton476.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton477.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton477.Name = "SimpleButton477"
        Me.SimpleButton477.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton478.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton478.Name = "SimpleButton478"
        Me.SimpleButton478.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton479.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton479.Name = "SimpleButton479"
        Me.SimpleButton479.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton480.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton480.Name = "SimpleButton480"
        Me.SimpleButton480.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton481.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton481.Name = "SimpleButton481"
        Me.SimpleButton481.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton482.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton482.Name = "SimpleButton482"
        Me.SimpleButton482.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton483.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton483.Name = "SimpleButton483"
        Me.SimpleButton483.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton484.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton484.Name = "SimpleButton484"
        Me.SimpleButton484.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton485.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton485.Name = "SimpleButton485"
        Me.SimpleButton485.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton486.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton486.Name = "SimpleButton486"
        Me.SimpleButton486.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton487.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton487.Name = "SimpleButton487"
        Me.SimpleButton487.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton488.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton488.Name = "SimpleButton488"
        Me.SimpleButton488.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton489.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton489.Name = "SimpleButton489"
        Me.SimpleButton489.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton490.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton490.Name = "SimpleButton490"
        Me.SimpleButton490.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton491.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton491.Name = "SimpleButton491"
        Me.SimpleButton491.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton492.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton492.Name = "SimpleButton492"
        Me.SimpleButton492.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton493.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton493.Name = "SimpleButton493"
        Me.SimpleButton493.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton494.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton494.Name = "SimpleButton494"
        Me.SimpleButton494.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton495.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton495.Name = "SimpleButton495"
        Me.SimpleButton495.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton496.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton496.Name = "SimpleButton496"
        Me.SimpleButton496.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton497.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton497.Name = "SimpleButton497"
        Me.SimpleButton497.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton498.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton498.Name = "SimpleButton498"
        Me.SimpleButton498.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton499.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton499.Name = "SimpleButton499"
        Me.SimpleButton499.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton500.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton500.Name = "SimpleButton500"
        Me.SimpleButton500.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton501.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton501.Name = "SimpleButton501"
        Me.SimpleButton501.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton502.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton502.Name = "SimpleButton502"
        Me.SimpleButton502.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton503.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton503.Name = "SimpleButton503"
        Me.SimpleButton503.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton504.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton504.Name = "SimpleButton504"
        Me.SimpleButton504.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton505.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton505.Name = "SimpleButton505"
        Me.SimpleButton505.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton506.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton506.Name = "SimpleButton506"
        Me.SimpleButton506.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton507.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton507.Name = "SimpleButton507"
        Me.SimpleButton507.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton508.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton508.Name = "SimpleButton508"
        Me.SimpleButton508.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton509.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton509.Name = "SimpleButton509"
        Me.SimpleButton509.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton510.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton510.Name = "SimpleButton510"
        Me.SimpleButton510.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage16
        '
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton511)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton512)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton513)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton514)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton515)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton516)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton517)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton518)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton519)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton520)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton521)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton522)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton523)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton524)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton525)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton526)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton527)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton528)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton529)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton530)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton531)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton532)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton533)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton534)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton535)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton536)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton537)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton538)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton539)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton540)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton541)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton542)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton543)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton544)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton545)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton546)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton547)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton548)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton549)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton550)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton551)
        Me.XtraTabPage16.Controls.Add(Me.SimpleButton552)
        Me.XtraTabPage16.Name = "XtraTabPage16"
        Me.XtraTabPage16.Text = "الصفحة رقم 16"
        Me.SimpleButton511.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton511.Name = "SimpleButton511"
        Me.SimpleButton511.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton512.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton512.Name = "SimpleButton512"
        Me.SimpleButton512.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton513.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton513.Name = "SimpleButton513"
        Me.SimpleButton513.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton514.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton514.Name = "SimpleButton514"
        Me.SimpleButton514.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton515.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton515.Name = "SimpleButton515"
        Me.SimpleButton515.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton516.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton516.Name = "SimpleButton516"
        Me.SimpleButton516.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton517.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton517.Name = "SimpleButton517"
        Me.SimpleButton517.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton518.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton518.Name = "SimpleButton518"
        Me.SimpleButton518.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton519.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton519.Name = "SimpleButton519"
        Me.SimpleButton519.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton520.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton520.Name = "SimpleButton520"
        Me.SimpleButton520.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton521.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton521.Name = "SimpleButton521"
        Me.SimpleButton521.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton522.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton522.Name = "SimpleButton522"
        Me.SimpleButton522.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton523.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton523.Name = "SimpleButton523"
        Me.SimpleButton523.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton524.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton524.Name = "SimpleButton524"
        Me.SimpleButton524.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton525.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton525.Name = "SimpleButton525"
        Me.SimpleButton525.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton526.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton526.Name = "SimpleButton526"
        Me.SimpleButton526.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton527.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton527.Name = "SimpleButton527"
        Me.SimpleButton527.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton528.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton528.Name = "SimpleButton528"
        Me.SimpleButton528.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton529.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton529.Name = "SimpleButton529"
        Me.SimpleButton529.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton530.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton530.Name = "SimpleButton530"
        Me.SimpleButton530.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton531.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton531.Name = "SimpleButton531"
        Me.SimpleButton531.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton532.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton532.Name = "SimpleButton532"
        Me.SimpleButton532.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton533.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton533.Name = "SimpleButton533"
        Me.SimpleButton533.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton534.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton534.Name = "SimpleButton534"
        Me.SimpleButton534.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton535.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton535.Name = "SimpleButton535"
        Me.SimpleButton535.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton536.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton536.Name = "SimpleButton536"
        Me.SimpleButton536.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton537.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton537.Name = "SimpleButton537"
        Me.SimpleButton537.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton538.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton538.Name = "SimpleButton538"
        Me.SimpleButton538.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton539.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton539.Name = "SimpleButton539"
        Me.SimpleButton539.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton540.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton540.Name = "SimpleButton540"
        Me.SimpleButton540.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton541.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton541.Name = "SimpleButton541"
        Me.SimpleButton541.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton542.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton542.Name = "SimpleButton542"
        Me.SimpleButton542.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton543.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton543.Name = "SimpleButton543"
        Me.SimpleButton543.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton544.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton544.Name = "SimpleButton544"
        Me.SimpleButton544.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton545.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton545.Name = "SimpleButton545"
        Me.SimpleButton545.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton546.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton546.Name = "SimpleButton546"
        Me.SimpleButton546.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton547.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton547.Name = "SimpleButton547"
        Me.SimpleButton547.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton548.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton548.Name = "SimpleButton548"
        Me.SimpleButton548.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton549.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton549.Name = "SimpleButton549"
        Me.SimpleButton549.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton550.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton550.Name = "SimpleButton550"
        Me.SimpleButton550.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton551.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton551.Name = "SimpleButton551"
        Me.SimpleButton551.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton552.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton552.Name = "SimpleButton552"
        Me.SimpleButton552.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage17
        '
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton553)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton554)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton555)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton556)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton557)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton558)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton559)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton560)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton561)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton562)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton563)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton564)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton565)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton566)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton567)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton568)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton569)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton570)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton571)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton572)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton573)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton574)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton575)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton576)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton577)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton578)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton579)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton580)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton581)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton582)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton583)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton584)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton585)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton586)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton587)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton588)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton589)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton590)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton591)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton592)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton593)
        Me.XtraTabPage17.Controls.Add(Me.SimpleButton594)
        Me.XtraTabPage17.Name = "XtraTabPage17"
        Me.XtraTabPage17.Text = "الصفحة رقم 17"
        Me.SimpleButton553.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton553.Name = "SimpleButton553"
        Me.SimpleButton553.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton554.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton554.Name = "SimpleButton554"
        Me.SimpleButton554.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton555.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton555.Name = "SimpleButton555"
        Me.SimpleButton555.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton556.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton556.Name = "SimpleButton556"
        Me.SimpleButton556.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton557.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton557.Name = "SimpleButton557"
        Me.SimpleButton557.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton558.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton558.Name = "SimpleButton558"
        Me.SimpleButton558.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton559.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton559.Name = "SimpleButton559"
        Me.SimpleButton559.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton560.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton560.Name = "SimpleButton560"
        Me.SimpleButton560.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton561.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton561.Name = "SimpleButton561"
        Me.SimpleButton561.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton562.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton562.Name = "SimpleButton562"
        Me.SimpleButton562.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton563.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton563.Name = "SimpleButton563"
        Me.SimpleButton563.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton564.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton564.Name = "SimpleButton564"
        Me.SimpleButton564.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton565.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton565.Name = "SimpleButton565"
        Me.SimpleButton565.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton566.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton566.Name = "SimpleButton566"
        Me.SimpleButton566.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton567.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton567.Name = "SimpleButton567"
        Me.SimpleButton567.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton568.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton568.Name = "SimpleButton568"
        Me.SimpleButton568.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton569.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton569.Name = "SimpleButton569"
        Me.SimpleButton569.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton570.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton570.Name = "SimpleButton570"
        Me.SimpleButton570.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton571.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton571.Name = "SimpleButton571"
        Me.SimpleButton571.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton572.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton572.Name = "SimpleButton572"
        Me.SimpleButton572.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton573.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton573.Name = "SimpleButton573"
        Me.SimpleButton573.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton574.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton574.Name = "SimpleButton574"
        Me.SimpleButton574.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton575.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton575.Name = "SimpleButton575"
        Me.SimpleButton575.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton576.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton576.Name = "SimpleButton576"
        Me.SimpleButton576.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton577.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton577.Name = "SimpleButton577"
        Me.SimpleButton577.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton578.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton578.Name = "SimpleButton578"
        Me.SimpleButton578.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton579.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton579.Name = "SimpleButton579"
        Me.SimpleButton579.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton580.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton580.Name = "SimpleButton580"
        Me.SimpleButton580.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton581.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton581.Name = "SimpleButton581"
        Me.SimpleButton581.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton582.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton582.Name = "SimpleButton582"
        Me.SimpleButton582.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton583.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton583.Name = "SimpleButton583"
        Me.SimpleButton583.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton584.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton584.Name = "SimpleButton584"
        Me.SimpleButton584.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton585.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton585.Name = "SimpleButton585"
        Me.SimpleButton585.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton586.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton586.Name = "SimpleButton586"
        Me.SimpleButton586.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton587.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton587.Name = "SimpleButton587"
        Me.SimpleButton587.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton588.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton588.Name = "SimpleButton588"
        Me.SimpleButton588.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton589.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton589.Name = "SimpleButton589"
        Me.SimpleButton589.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton590.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton590.Name = "SimpleButton590"
        Me.SimpleButton590.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton591.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton591.Name = "SimpleButton591"
        Me.SimpleButton591.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton592.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton592.Name = "SimpleButton592"
        Me.SimpleButton592.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton593.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton593.Name = "SimpleButton593"
        Me.SimpleButton593.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton594.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton594.Name = "SimpleButton594"
        Me.SimpleButton594.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage18
        '
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton595)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton596)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton597)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton598)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton599)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton600)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton601)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton602)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton603)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton604)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton605)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton606)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton607)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton608)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton609)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton610)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton611)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton612)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton613)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton614)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton615)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton616)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton617)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton618)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton619)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton620)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton621)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton622)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton623)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton624)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton625)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton626)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton627)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton628)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton629)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton630)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton631)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton632)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton633)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton634)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton635)
        Me.XtraTabPage18.Controls.Add(Me.SimpleButton636)
        Me.XtraTabPage18.Name = "XtraTabPage18"
        Me.XtraTabPage18.Text = "الصفحة رقم 18"
        Me.SimpleButton595.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton595.Name = "SimpleButton595"
        Me.SimpleButton595.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton596.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton596.Name = "SimpleButton596"
        Me.SimpleButton596.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton597.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton597.Name = "SimpleButton597"
        Me.SimpleButton597.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton598.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton598.Name = "SimpleButton598"
        Me.SimpleButton598.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton599.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton599.Name = "SimpleButton599"
        Me.SimpleButton599.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton600.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton600.Name = "SimpleButton600"
        Me.SimpleButton600.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton601.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton601.Name = "SimpleButton601"
        Me.SimpleButton601.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton602.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton602.Name = "SimpleButton602"
        Me.SimpleButton602.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton603.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton603.Name = "SimpleButton603"
        Me.SimpleButton603.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton604.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton604.Name = "SimpleButton604"
        Me.SimpleButton604.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton605.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton605.Name = "SimpleButton605"
        Me.SimpleButton605.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton606.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton606.Name = "SimpleButton606"
        Me.SimpleButton606.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton607.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton607.Name = "SimpleButton607"
        Me.SimpleButton607.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton608.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton608.Name = "SimpleButton608"
        Me.SimpleButton608.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton609.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton609.Name = "SimpleButton609"
        Me.SimpleButton609.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton610.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton610.Name = "SimpleButton610"
        Me.SimpleButton610.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton611.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton611.Name = "SimpleButton611"
        Me.SimpleButton611.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton612.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton612.Name = "SimpleButton612"
        Me.SimpleButton612.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton613.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton613.Name = "SimpleButton613"
        Me.SimpleButton613.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton614.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton614.Name = "SimpleButton614"
        Me.SimpleButton614.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton615.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton615.Name = "SimpleButton615"
        Me.SimpleButton615.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton616.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton616.Name = "SimpleButton616"
        Me.SimpleButton616.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton617.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton617.Name = "SimpleButton617"
        Me.SimpleButton617.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton618.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton618.Name = "SimpleButton618"
        Me.SimpleButton618.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton619.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton619.Name = "SimpleButton619"
        Me.SimpleButton619.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton620.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton620.Name = "SimpleButton620"
        Me.SimpleButton620.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton621.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton621.Name = "SimpleButton621"
        Me.SimpleButton621.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton622.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton622.Name = "SimpleButton622"
        Me.SimpleButton622.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton623.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton623.Name = "SimpleButton623"
        Me.SimpleButton623.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton624.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton624.Name = "SimpleButton624"
        Me.SimpleButton624.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton625.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton625.Name = "SimpleButton625"
        Me.SimpleButton625.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton626.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton626.Name = "SimpleButton626"
        Me.SimpleButton626.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton627.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton627.Name = "SimpleButton627"
        Me.SimpleButton627.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton628.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton628.Name = "SimpleButton628"
        Me.SimpleButton628.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton629.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton629.Name = "SimpleButton629"
        Me.SimpleButton629.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton630.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton630.Name = "SimpleButton630"
        Me.SimpleButton630.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton631.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton631.Name = "SimpleButton631"
        Me.SimpleButton631.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton632.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton632.Name = "SimpleButton632"
        Me.SimpleButton632.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton633.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton633.Name = "SimpleButton633"
        Me.SimpleButton633.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton634.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton634.Name = "SimpleButton634"
        Me.SimpleButton634.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton635.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton635.Name = "SimpleButton635"
        Me.SimpleButton635.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton636.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton636.Name = "SimpleButton636"
        Me.SimpleButton636.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage19
        '
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton637)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton638)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton639)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton640)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton641)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton642)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton643)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton644)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton645)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton646)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton647)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton648)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton649)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton650)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton651)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton652)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton653)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton654)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton655)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton656)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton657)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton658)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton659)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton660)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton661)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton662)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton663)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton664)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton665)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton666)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton667)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton668)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton669)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton670)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton671)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton672)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton673)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton674)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton675)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton676)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton677)
        Me.XtraTabPage19.Controls.Add(Me.SimpleButton678)
        Me.XtraTabPage19.Name = "XtraTabPage19"
        Me.XtraTabPage19.Text = "الصفحة رقم 19"
        Me.SimpleButton637.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton637.Name = "SimpleButton637"
        Me.SimpleButton637.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton638.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton638.Name = "SimpleButton638"
        Me.SimpleButton638.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton639.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton639.Name = "SimpleButton639"
        Me.SimpleButton639.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton640.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton640.Name = "SimpleButton640"
        Me.SimpleButton640.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton641.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton641.Name = "SimpleButton641"
        Me.SimpleButton641.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton642.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton642.Name = "SimpleButton642"
        Me.SimpleButton642.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton643.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton643.Name = "SimpleButton643"
        Me.SimpleButton643.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton644.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton644.Name = "SimpleButton644"
        Me.SimpleButton644.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton645.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton645.Name = "SimpleButton645"
        Me.SimpleButton645.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton646.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton646.Name = "SimpleButton646"
        Me.SimpleButton646.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton647.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton647.Name = "SimpleButton647"
        Me.SimpleButton647.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton648.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton648.Name = "SimpleButton648"
        Me.SimpleButton648.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton649.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton649.Name = "SimpleButton649"
        Me.SimpleButton649.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton650.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton650.Name = "SimpleButton650"
        Me.SimpleButton650.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton651.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton651.Name = "SimpleButton651"
        Me.SimpleButton651.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton652.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton652.Name = "SimpleButton652"
        Me.SimpleButton652.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton653.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton653.Name = "SimpleButton653"
        Me.SimpleButton653.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton654.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton654.Name = "SimpleButton654"
        Me.SimpleButton654.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton655.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton655.Name = "SimpleButton655"
        Me.SimpleButton655.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton656.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton656.Name = "SimpleButton656"
        Me.SimpleButton656.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton657.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton657.Name = "SimpleButton657"
        Me.SimpleButton657.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton658.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton658.Name = "SimpleButton658"
        Me.SimpleButton658.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton659.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton659.Name = "SimpleButton659"
        Me.SimpleButton659.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton660.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton660.Name = "SimpleButton660"
        Me.SimpleButton660.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton661.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton661.Name = "SimpleButton661"
        Me.SimpleButton661.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton662.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton662.Name = "SimpleButton662"
        Me.SimpleButton662.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton663.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton663.Name = "SimpleButton663"
        Me.SimpleButton663.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton664.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton664.Name = "SimpleButton664"
        Me.SimpleButton664.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton665.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton665.Name = "SimpleButton665"
        Me.SimpleButton665.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton666.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton666.Name = "SimpleButton666"
        Me.SimpleButton666.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton667.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton667.Name = "SimpleButton667"
        Me.SimpleButton667.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton668.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton668.Name = "SimpleButton668"
        Me.SimpleButton668.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton669.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton669.Name = "SimpleButton669"
        Me.SimpleButton669.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton670.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton670.Name = "SimpleButton670"
        Me.SimpleButton670.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton671.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton671.Name = "SimpleButton671"
        Me.SimpleButton671.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton672.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton672.Name = "SimpleButton672"
        Me.SimpleButton672.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton673.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton673.Name = "SimpleButton673"
        Me.SimpleButton673.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton674.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton674.Name = "SimpleButton674"
        Me.SimpleButton674.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton675.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton675.Name = "SimpleButton675"
        Me.SimpleButton675.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton676.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton676.Name = "SimpleButton676"
        Me.SimpleButton676.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton677.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton677.Name = "SimpleButton677"
        Me.SimpleButton677.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton678.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton678.Name = "SimpleButton678"
        Me.SimpleButton678.Size = New System.Drawing.Size(120, 70)
        '
        'XtraTabPage20
        '
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton679)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton680)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton681)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton682)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton683)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton684)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton685)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton686)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton687)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton688)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton689)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton690)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton691)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton692)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton693)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton694)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton695)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton696)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton697)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton698)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton699)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton700)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton701)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton702)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton703)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton704)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton705)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton706)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton707)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton708)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton709)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton710)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton711)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton712)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton713)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton714)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton715)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton716)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton717)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton718)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton719)
        Me.XtraTabPage20.Controls.Add(Me.SimpleButton720)
        Me.XtraTabPage20.Name = "XtraTabPage20"
        Me.XtraTabPage20.Text = "الصفحة رقم 20"
        Me.SimpleButton679.Location = New System.Drawing.Point(10, 10)
        Me.SimpleButton679.Name = "SimpleButton679"
        Me.SimpleButton679.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton680.Location = New System.Drawing.Point(136, 10)
        Me.SimpleButton680.Name = "SimpleButton680"
        Me.SimpleButton680.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton681.Location = New System.Drawing.Point(262, 10)
        Me.SimpleButton681.Name = "SimpleButton681"
        Me.SimpleButton681.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton682.Location = New System.Drawing.Point(388, 10)
        Me.SimpleButton682.Name = "SimpleButton682"
        Me.SimpleButton682.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton683.Location = New System.Drawing.Point(514, 10)
        Me.SimpleButton683.Name = "SimpleButton683"
        Me.SimpleButton683.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton684.Location = New System.Drawing.Point(640, 10)
        Me.SimpleButton684.Name = "SimpleButton684"
        Me.SimpleButton684.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton685.Location = New System.Drawing.Point(10, 86)
        Me.SimpleButton685.Name = "SimpleButton685"
        Me.SimpleButton685.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton686.Location = New System.Drawing.Point(136, 86)
        Me.SimpleButton686.Name = "SimpleButton686"
        Me.SimpleButton686.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton687.Location = New System.Drawing.Point(262, 86)
        Me.SimpleButton687.Name = "SimpleButton687"
        Me.SimpleButton687.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton688.Location = New System.Drawing.Point(388, 86)
        Me.SimpleButton688.Name = "SimpleButton688"
        Me.SimpleButton688.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton689.Location = New System.Drawing.Point(514, 86)
        Me.SimpleButton689.Name = "SimpleButton689"
        Me.SimpleButton689.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton690.Location = New System.Drawing.Point(640, 86)
        Me.SimpleButton690.Name = "SimpleButton690"
        Me.SimpleButton690.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton691.Location = New System.Drawing.Point(10, 162)
        Me.SimpleButton691.Name = "SimpleButton691"
        Me.SimpleButton691.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton692.Location = New System.Drawing.Point(136, 162)
        Me.SimpleButton692.Name = "SimpleButton692"
        Me.SimpleButton692.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton693.Location = New System.Drawing.Point(262, 162)
        Me.SimpleButton693.Name = "SimpleButton693"
        Me.SimpleButton693.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton694.Location = New System.Drawing.Point(388, 162)
        Me.SimpleButton694.Name = "SimpleButton694"
        Me.SimpleButton694.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton695.Location = New System.Drawing.Point(514, 162)
        Me.SimpleButton695.Name = "SimpleButton695"
        Me.SimpleButton695.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton696.Location = New System.Drawing.Point(640, 162)
        Me.SimpleButton696.Name = "SimpleButton696"
        Me.SimpleButton696.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton697.Location = New System.Drawing.Point(10, 238)
        Me.SimpleButton697.Name = "SimpleButton697"
        Me.SimpleButton697.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton698.Location = New System.Drawing.Point(136, 238)
        Me.SimpleButton698.Name = "SimpleButton698"
        Me.SimpleButton698.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton699.Location = New System.Drawing.Point(262, 238)
        Me.SimpleButton699.Name = "SimpleButton699"
        Me.SimpleButton699.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton700.Location = New System.Drawing.Point(388, 238)
        Me.SimpleButton700.Name = "SimpleButton700"
        Me.SimpleButton700.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton701.Location = New System.Drawing.Point(514, 238)
        Me.SimpleButton701.Name = "SimpleButton701"
        Me.SimpleButton701.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton702.Location = New System.Drawing.Point(640, 238)
        Me.SimpleButton702.Name = "SimpleButton702"
        Me.SimpleButton702.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton703.Location = New System.Drawing.Point(10, 314)
        Me.SimpleButton703.Name = "SimpleButton703"
        Me.SimpleButton703.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton704.Location = New System.Drawing.Point(136, 314)
        Me.SimpleButton704.Name = "SimpleButton704"
        Me.SimpleButton704.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton705.Location = New System.Drawing.Point(262, 314)
        Me.SimpleButton705.Name = "SimpleButton705"
        Me.SimpleButton705.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton706.Location = New System.Drawing.Point(388, 314)
        Me.SimpleButton706.Name = "SimpleButton706"
        Me.SimpleButton706.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton707.Location = New System.Drawing.Point(514, 314)
        Me.SimpleButton707.Name = "SimpleButton707"
        Me.SimpleButton707.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton708.Location = New System.Drawing.Point(640, 314)
        Me.SimpleButton708.Name = "SimpleButton708"
        Me.SimpleButton708.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton709.Location = New System.Drawing.Point(10, 390)
        Me.SimpleButton709.Name = "SimpleButton709"
        Me.SimpleButton709.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton710.Location = New System.Drawing.Point(136, 390)
        Me.SimpleButton710.Name = "SimpleButton710"
        Me.SimpleButton710.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton711.Location = New System.Drawing.Point(262, 390)
        Me.SimpleButton711.Name = "SimpleButton711"
        Me.SimpleButton711.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton712.Location = New System.Drawing.Point(388, 390)
        Me.SimpleButton712.Name = "SimpleButton712"
        Me.SimpleButton712.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton713.Location = New System.Drawing.Point(514, 390)
        Me.SimpleButton713.Name = "SimpleButton713"
        Me.SimpleButton713.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton714.Location = New System.Drawing.Point(640, 390)
        Me.SimpleButton714.Name = "SimpleButton714"
        Me.SimpleButton714.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton715.Location = New System.Drawing.Point(10, 466)
        Me.SimpleButton715.Name = "SimpleButton715"
        Me.SimpleButton715.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton716.Location = New System.Drawing.Point(136, 466)
        Me.SimpleButton716.Name = "SimpleButton716"
        Me.SimpleButton716.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton717.Location = New System.Drawing.Point(262, 466)
        Me.SimpleButton717.Name = "SimpleButton717"
        Me.SimpleButton717.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton718.Location = New System.Drawing.Point(388, 466)
        Me.SimpleButton718.Name = "SimpleButton718"
        Me.SimpleButton718.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton719.Location = New System.Drawing.Point(514, 466)
        Me.SimpleButton719.Name = "SimpleButton719"
        Me.SimpleButton719.Size = New System.Drawing.Size(120, 70)
        Me.SimpleButton720.Location = New System.Drawing.Point(640, 466)
        Me.SimpleButton720.Name = "SimpleButton720"
        Me.SimpleButton720.Size = New System.Drawing.Size(120, 70)
        '
        'ShortcutClickTimer
        '
        Me.ShortcutClickTimer.Interval = 25
        '
        'FrmShortCut
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 600)
        Me.Controls.Add(Me.TabControl1)
        Me.KeyPreview = True
        Me.Name = "FrmShortCut"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
